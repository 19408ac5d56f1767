''' <summary>
''' Shows the entries of Datasources in a list view with Id, client and site columns, and refills it
''' as the find box text changes. LoadItems clears the view and adds each entry that MatchFilter
''' accepts, so Datasources must be filled before it is called. Clicking a column header sorts the
''' rows by that column's text through ListViewItemComparer.
''' </summary>
Public Class frmAddDataSource

    ''' <summary>
    ''' Once a filter is set, MatchFilter calls ToLower on Site and Client, so entries need both
    ''' set.
    ''' </summary>
    Public Datasources As New List(Of DataSource)

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

    End Sub

    Private Sub frmAddDataSource_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' The clicked column's index picks which subitem is compared; the sort is always
        ' ascending, so clicking the same column again does not reverse it.
        ListView1.ListViewItemSorter = New ListViewItemComparer(e.Column)
        ListView1.Sort()
    End Sub

    Public Sub LoadItems(Optional ByVal filter As String = "")
        ListView1.Items.Clear()
        For Each DS As DataSource In Datasources
            If MatchFilter(DS, filter) Then
                With ListView1.Items
                    With .Add(DS.Id)
                        .SubItems.Add(DS.Client)
                        .SubItems.Add(DS.Site)
                    End With
                End With
            End If
        Next
    End Sub

    Public Class ListViewItemComparer
        Implements IComparer
        Private col As Integer
        Public Sub New()
            col = 0
        End Sub
        Public Sub New(ByVal column As Integer)
            col = column
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim returnVal As Integer = -1
            ' The Id column is left-padded to three digits so short numeric ids sort by value,
            ' e.g. "7" becomes "007" and sorts before "12" ("012"); ids of four or more characters
            ' are not padded.
            If col = 0 Then
                returnVal = [String].Compare( _
                 CType(x, ListViewItem).SubItems(col).Text.PadLeft(3, "0"c), _
                 CType(y, ListViewItem).SubItems(col).Text.PadLeft(3, "0"c))
            Else
                returnVal = [String].Compare( _
                 CType(x, ListViewItem).SubItems(col).Text, _
                 CType(y, ListViewItem).SubItems(col).Text)
            End If
            Return returnVal
        End Function
    End Class

    Private Function MatchFilter(ByVal ds As DataSource, ByVal filter As String) As Boolean
        If String.IsNullOrEmpty(filter) Then
            Return True
        ElseIf ds.Id = filter Then
            Return True
        ElseIf ds.Site.ToLower.Contains(filter.ToLower) Then
            Return True
        ElseIf ds.Client.ToLower.Contains(filter.ToLower) Then
            Return True
        End If
        Return False
    End Function

    Private Sub txtFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        LoadItems(txtFind.Text)
    End Sub
End Class

Public Class DataSource
    Public Property Id As String
    Public Property Client As String
    Public Property Site As String
End Class
