Public Class frmBuild

    ''' <summary>
    ''' True for a beta build, False for a final one.
    ''' </summary>
    Public ReadOnly Property IsBeta() As Boolean
        Get
            Return rbtBeta.Checked
        End Get
    End Property

    Private Sub frmBuild_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub
End Class
