''' <summary>
''' A dialog whose only code calls WindowHelper.SetCorners when it loads.
''' </summary>
Public Class frmSaveUpdates

    Private Sub frmSaveUpdates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub
End Class
