''' <summary>
''' Shows pages in a WebBrowser control at the public Url plus a filter mask read from toolbar
''' buttons and a text box. Reload, also run by the reload button, builds that address and either
''' navigates to it or refreshes the page when the address is unchanged. Navigating events from the
''' browser are passed on to callers, except while pStopEvents is set during Reload.
''' </summary>
Public Class HtmlBrowser

#Region " Fields "

    Private pStopEvents As Boolean
    Private pDebug As Boolean = False
    Public Url As String

#End Region

#Region " Properties "

    Public ReadOnly Property Filter() As String
        Get
            ' Ten '0'/'1' characters in fixed button order, so only Bug and New checked gives
            ' "0100010000", then the optional autoexpand and escaped by parameters.
            Dim lFilter As String = ""
            If tsbBuild.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbBug.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbInfo.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbQuestion.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbTask.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbNew.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbInProgress.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbPaused.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbCanceled.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbFinished.Checked Then lFilter += "1" Else lFilter += "0"
            If tsbauto.Checked Then lFilter += "&autoexpand=1"
            If Not tstxtBy.Text = "" Then lFilter += "&by=" + Uri.EscapeDataString(tstxtBy.Text)
            Return lFilter
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub Reload()
        ' An empty Url does nothing and leaves the flag untouched.
        If Url = "" Then Exit Sub
        pStopEvents = True
        Try
            Dim sNewUrl As String = Url + "&Msk=" + Filter
            ' Static, so it keeps the last address between calls, and a repeated address refreshes
            ' instead of navigating again.
            Static sCurrentUrl As String = ""
            If pDebug Then InputBox("", "Navigating to", sNewUrl)
            If sNewUrl <> sCurrentUrl Then
                WebBrowser1.Navigate(sNewUrl)
            Else
                WebBrowser1.Refresh()
            End If
            sCurrentUrl = sNewUrl
        Catch ex As Exception
            Throw ex
        End Try
        pStopEvents = False
    End Sub

#End Region

#Region " Events "

    Public Event Navigating(ByRef e As System.Windows.Forms.WebBrowserNavigatingEventArgs)

    Private Sub WebBrowser1_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
      ' Skips one navigation while the flag is set, then clears the flag so later navigations are
      ' passed on.
      If pStopEvents Then pStopEvents = False : Exit Sub
      RaiseEvent Navigating(e)
    End Sub

    Private Sub btnReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReload.Click
      Reload()
    End Sub

#End Region

End Class
