''' <summary>
''' Checks that SplitQuotedString puts the first five fields of a change row into one list and the
''' rest into the other, keeps commas and doubled quotes inside quotes, reads further lines until
''' the quote closes, and throws when input ends first.
''' </summary>
Public Class ReplicationRulesTests
    <Fact>
    Public Sub SplitQuotedStringKeepsQuotedCommasAndReadsOnUntilTheQuoteCloses()
        Dim rep As New Replicator(Nothing, Nothing)
        Dim a As New ArrayList, b As New ArrayList
        rep.SplitQuotedString(New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes("line two',9" & vbCrLf))), "7,'2024-01-01','Pens',1,'I',5,'It''s, a", a, b)
        Assert.Equal({"7", "'2024-01-01'", "'Pens'", "1", "'I'"}, a.ToArray())
        Assert.Equal({"5", "'It''s, a" & vbCrLf & "line two'", "9"}, b.ToArray())
        Assert.Throws(Of Exception)(Sub() rep.SplitQuotedString(New StreamReader(New MemoryStream()), "1,'open", New ArrayList, New ArrayList))
    End Sub
End Class
