Public Class ReplicationRulesTests
    ''' <summary>A log that keeps the texts written to it.</summary>
    Private Class ListLog
        Implements ILogWriter
        Public ReadOnly Lines As New List(Of String)
        Public Sub Clear() Implements ILogWriter.Clear
        End Sub
        Public Function WriteLine(Optional ByVal Text As String = "", Optional ByVal Style As ILogWriter.LineStyle = ILogWriter.LineStyle.Description, Optional ByVal Position As Integer = -1, Optional ByVal Overwrite As Boolean = False, Optional ByVal FixedSizeFont As Boolean = False) As Integer Implements ILogWriter.WriteLine
            Lines.Add(Text)
            Return 0
        End Function
    End Class

    <Fact>
    Public Sub SplitQuotedStringKeepsQuotedCommasAndReadsOnUntilTheQuoteCloses()
        Dim rep As New Replicator(Nothing, Nothing)
        Dim a As New ArrayList, b As New ArrayList
        rep.SplitQuotedString(New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes("line two',9" & vbCrLf))), "7,'2024-01-01','Pens',1,'I',5,'It''s, a",a, b)
        Assert.Equal({"7", "'2024-01-01'", "'Pens'", "1", "'I'"}, a.ToArray())
        Assert.Equal({"5", "'It''s, a" & vbCrLf & "line two'", "9"}, b.ToArray())
        Assert.Throws(Of Exception)(Sub() rep.SplitQuotedString(New StreamReader(New MemoryStream()), "1,'open", New ArrayList, New ArrayList))
    End Sub

    ''' <summary>
    ''' A file is sent in blocks of a fifth of it rounded to 10000 bytes, at least 10000 and at most
    ''' 200000, the rest in one last block: each block logs the share sent.
    ''' </summary>
    <Theory>
    <InlineData(5000, "0 %,100 %")>
    <InlineData(30000, "0 %,33 %,67 %,100 %")>
    <InlineData(1234567, "0 %,16 %,32 %,49 %,65 %,81 %,97 %,100 %")>
    Public Sub UploaderSendsBlocksOfAFifthBetween10000And200000Bytes(ByVal size As Integer, ByVal shares As String)
        Dim file As String = Path.Combine(Folder("upload"), size & ".zip")
        Dim data(size - 1) As Byte
        Call New Random(size).NextBytes(data)
        IO.File.WriteAllBytes(file, data)
        Dim service As New Dalroria.ProjectServiceWse With {.Url = "http://" & WebServer & "/Xml/ProjectService.asmx"}
        Dim ui As New Dalroria.UploadInfo With {.SourceFile = file, .SourceFileType = "zip", .FileName = "RULES_" & size & ".zip", .FileNameUID = Guid.NewGuid}
        service.NewFiles({New Dalroria.FileInfo With {.FileName = ui.FileName, .FilePath = "", .StorageName = "DATA_RULES", .ApplicationCode = "", .ApplicationVersion = "", .Description = "", .FileNameUID = ui.FileNameUID}})
        Dim log As New ListLog
        Call New Uploader(service, Nothing, log).UploadFile(ui)
        Assert.Equal(shares, String.Join(",", log.Lines.Select(Function(l) l.Split(vbTab)(1))))
        Assert.True(ui.Uploaded)
        Assert.Equal(data, IO.File.ReadAllBytes(Path.Combine(WebData, "files", "data", "RULES", ui.FileName)))
    End Sub
End Class
