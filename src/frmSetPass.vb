''' <summary>
''' Password dialog that takes the password twice and warns while blocking an OK close when the two
''' entries differ. On load, its corners are set and its size is locked to the opening height, with
''' the width between the opening width and twice that.
''' </summary>
Public Class frmSetPass

    Public Sub New()
        InitializeComponent()
        WindowHelper.SetCorners(Me)
    End Sub

    Private Sub frmSetPass_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating

        If txtPass1.Text <> txtPass2.Text Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmSetPass_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Only an OK result is checked, so Cancel or other results close even with mismatched
        ' entries.
        If Me.DialogResult = Windows.Forms.DialogResult.OK _
        AndAlso txtPass1.Text <> txtPass2.Text Then
            MsgBox("Opakované zadání hesla se neshoduje se zadaným heslem", MsgBoxStyle.Critical, "Chyba zadání hesla")
            e.Cancel = True
        End If

    End Sub

    Private Sub frmSetPass_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            WindowHelper.SetCorners(Me)
            MinimumSize = Size
            MaximumSize = New Size(Size.Width * 2, Size.Height)
        End With
    End Sub
End Class
