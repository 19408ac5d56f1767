' Appends log lines to a daily text file in a Logs folder beside the executable. Each line gets a
' time and an ERR or INF tag. A tab splits a line into a left key and a right value, and
' consecutive lines with the same key merge onto one line until Clear breaks the chain.
Imports System.IO
Imports System.Reflection

Public Class FileLogWriter
  Implements ILogWriter

  Private pFile As String

  Public Sub New()
    Dim dir = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    ' One file per calendar day, chosen when the writer is constructed.
    pFile = Path.Combine(dir, String.Format("Logs\Log_{0:yyyy-MM-dd}.txt", Date.Today))
    Directory.CreateDirectory(Path.GetDirectoryName(pFile))

    Dim text = "===================================================================================================" & vbCrLf &
                String.Format("{0:HH:mm:ss}: START", Date.Now) & vbCrLf &
                "==================================================================================================="

    ' If the day's file already exists, blank lines are written before the new START banner.
    If (File.Exists(pFile)) Then text = vbCrLf & vbCrLf & text
    File.AppendAllText(pFile, text)
  End Sub

  Public Sub Clear() Implements ILogWriter.Clear
    File.AppendAllText(pFile, vbCrLf & "---------------------------------------------------------------------------------------------------")
    ' Resets the key so the next line starts a new entry.
    oldLeft = Nothing
  End Sub

  Private oldLeft As String

  Public Function WriteLine(Optional ByVal Text As String = "", Optional ByVal Style As ILogWriter.LineStyle = ILogWriter.LineStyle.Description, Optional ByVal Position As Integer = -1, Optional ByVal Overwrite As Boolean = False, Optional ByVal FixedSizeFont As Boolean = False) As Integer Implements ILogWriter.WriteLine
    If String.IsNullOrEmpty(Text) Then Return 0
    Text = Text.Replace(vbCrLf, " ")
    ' Exactly one tab splits key and value; no tab or several tabs keep the whole text as the key,
    ' with tabs turned into spaces.
    Dim ar = Text.Split(CChar(vbTab))
    Dim left, right As String
    If ar.Length = 2 Then
      left = ar(0)
      right = ar(1)
    Else
      left = Text.Replace(vbTab, " ")
      right = ""
    End If

    ' Writing "Copy<tab>a" and then "Copy<tab>b" gives one line ending in "Copy a b".
    If left = oldLeft AndAlso right <> "" Then
      File.AppendAllText(pFile, String.Format(" {0}", right))
    Else
      If right <> "" Then
        File.AppendAllText(pFile, vbCrLf & String.Format("{0:HH:mm:ss}: {1} - {2} {3}", Date.Now, WriteStyle(Style), left, right))
      Else
        File.AppendAllText(pFile, vbCrLf & String.Format("{0:HH:mm:ss}: {1} - {2}", Date.Now, WriteStyle(Style), left))
      End If
    End If
    oldLeft = left
    Return 0
  End Function

  Private Function WriteStyle(ByVal Style As ILogWriter.LineStyle)
    Select Case Style
      Case ILogWriter.LineStyle.Err : Return "ERR"
      Case Else : Return "INF"
    End Select
  End Function
End Class
