''' <summary>
''' Reversibly scrambles a string: Crypt trims it, wraps it in "&lt;" and "/&gt;", reverses the
''' order of its two-character chunks and Base64-encodes the ASCII bytes; DeCrypt undoes each step.
''' </summary>
Public Class CryptTools
  Public Shared Function Crypt(ByVal value As String) As String
    Dim st As String = ""
    If value = "" Then Return ""
    value = "<" & Trim(value) & "/>"
    For i As Integer = 1 To Len(value) Step 2
      st = Mid(value, i, 2) & st
    Next
    Return Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(st))
  End Function

  Public Shared Function DeCrypt(ByVal value As String) As String
    Dim i As Integer, st As String = ""
    If value = "" Then Return ""
    value = System.Text.Encoding.ASCII.GetString(Convert.FromBase64String(value))

    i = Len(value) - 1
    Do While i >= 1
      st = st & Mid(value, i, 2)
      i = i - 2
    Loop
    ' With an odd length, the leftover first character is appended last. For example, ">b/<a"
    ' rebuilds "<ab/>".
    If i = 0 Then st = st & Mid(value, 1, 1)
    st = Trim(st)
    Return Mid(st, 2, Len(st) - 3)
  End Function
End Class
