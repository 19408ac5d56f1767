''' <summary>
''' Runs the main form with the first command-line argument, or an empty string.
''' </summary>
Module Program
  Sub Main(ByVal args() As String)
    Application.Run(New MainForm(If(args.Length > 0, args(0), "")))
  End Sub
End Module
