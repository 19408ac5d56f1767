''' <summary>
''' Form whose load handler passes itself to WindowHelper.SetCorners before the form is first shown.
''' </summary>
Public Class frmUpdateApp

    Private Sub frmUpdateApp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WindowHelper.SetCorners(Me)
    End Sub
End Class
