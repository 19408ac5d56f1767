''' <summary>
''' Two IComparer implementations sort IO.FileInfo objects passed as Object, as non-generic sorts
''' such as Array.Sort require. The first orders files by full path alone. The second orders them by
''' where each file's name without extension appears in a given list, matched trimmed and
''' case-insensitively, and falls back to the full path.
''' </summary>
Public Class FileInfoComparer
    Implements IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim FX As IO.FileInfo = CType(x, IO.FileInfo)
        Dim FY As IO.FileInfo = CType(y, IO.FileInfo)
        Return String.Compare(FX.FullName, FY.FullName)
    End Function
End Class
Public Class PriorizedFileInfoComparer
    Implements IComparer
    Private _priorizedFiles() As String
    Public Sub New(ByVal priorizedFiles() As String)
        _priorizedFiles = priorizedFiles
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim FX As IO.FileInfo = CType(x, IO.FileInfo)
        Dim FY As IO.FileInfo = CType(y, IO.FileInfo)

        Dim iX As Integer = Array.FindIndex(_priorizedFiles, Function(line) If(String.IsNullOrEmpty(line), False, line.Trim.Equals( _
        IO.Path.GetFileNameWithoutExtension(FX.Name), StringComparison.OrdinalIgnoreCase)))
        Dim iY As Integer = Array.FindIndex(_priorizedFiles, Function(line) If(String.IsNullOrEmpty(line), False, line.Trim.Equals( _
        IO.Path.GetFileNameWithoutExtension(FY.Name), StringComparison.OrdinalIgnoreCase)))
        ' Unlisted files get 32767, so they sort after listed ones. With the list
        ' {"readme","setup"}, Setup.exe (index 1) comes before a.txt (32767), and two unlisted
        ' files compare by full path.
        If iX = -1 Then iX = 32767
        If iY = -1 Then iY = 32767
        If iX = iY Then
            Return String.Compare(FX.FullName, FY.FullName)
        Else
            Return iX.CompareTo(iY)
        End If
    End Function
End Class
