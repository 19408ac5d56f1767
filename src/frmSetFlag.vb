''' <summary>
''' Modal dialog for choosing a beta or final flag to set or clear, plus a numeric parameter for
''' that choice. Each action button stores its choice in Operation and closes with OK, and both
''' cancel buttons close with Cancel. Once the dialog returns, the caller reads Operation first,
''' because Parameter uses it to pick which radio group to read.
''' </summary>
Public Class frmSetFlag

    ''' <summary>
    ''' Starts as Cancel (0), so a new dialog closed without any button click still reports Cancel.
    ''' </summary>
    Public Operation as Operations
    Public Enum Operations
        SetBeta = 1
        SetFinal = 2
        ClearBeta = 3
        ClearFinal = 4
        Cancel = 0
    End Enum

    Private Sub btnSetBeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetBeta.Click
        Operation = Operations.SetBeta
        ' Setting DialogResult ends the modal dialog by hiding the form, not disposing it, so the
        ' caller can still read Operation and Parameter after the dialog returns.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnSetFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetFinal.Click
        Operation = Operations.SetFinal
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnClearBeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearBeta.Click
        Operation = Operations.ClearBeta
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnClearFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearFinal.Click
        Operation = Operations.ClearFinal
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel2.Click, btnCancel1.Click
        Operation = Operations.Cancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public ReadOnly Property Parameter() As Byte
        Get
            Select Case Operation
                Case Operations.SetBeta, Operations.SetFinal
                    If rbSet1.Checked Then Return 1
                    If rbSet2.Checked Then Return 2
                    If rbSet3.Checked Then Return 3
                    If rbSet4.Checked Then Return 4
                    ' The build number is offset by 10 to keep it apart from the fixed choices 1
                    ' to 4, so a build of 3 gives 13. A value above 245 does not fit in a Byte.
                    If rbSet5.Checked Then Return CByte(numBuild.Value + 10)
                    ' Returns 0 when no radio button in the set group is checked, the same value
                    ' that Cancel gets below.
                    Return 0
                Case Operations.ClearBeta, Operations.ClearFinal
                    If rbClear1.Checked Then Return 1
                    If rbClear2.Checked Then Return 2
                    Return 0
                Case Else
                    Return 0
            End Select

        End Get
    End Property

    Private Sub frmSetFlag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub
End Class
