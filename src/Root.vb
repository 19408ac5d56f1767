' Provides the home plugin of the main form. It names itself after the configured database, adds
' Save and Check-for-update buttons to the top menu, and adds a configuration node with a history
' child under its root node. Activate switches the main form's content by path between the start
' HTML page, a property grid bound to the shared Config object and the history HTML page. It also
' toggles the toolbar panels and which button shows. OnAction then handles clicks on those buttons
' by their tag.
Imports System.Drawing.Design

Public Class Root : Inherits Plugin
    Public Sub New(ByVal Parent As MainForm)
        MyBase.New()
        pName = Parent.Config.DatabaseName
        pIcon = "home"
        pTag = "root"
        ConnectTo(Parent)
        AddSeparator()
        pButtons(btnSave) = AddButton("save", My.Resources.Resource.BtnSaveSetting, "doc_save", MenuTypes.Top)
        pButtons(btnCheckApp) = AddButton("checkapp", My.Resources.Resource.BtnCheckNewVersion, "run2", MenuTypes.Top)
        AddSeparator()
        Dim N As TreeNode
        N = RootNode.Nodes.Add("root\cfg", My.Resources.Resource.ConfigNodeTitle, "properties", "properties")
        N.Nodes.Add("history", My.Resources.Resource.HistoriNodeTitle, "script", "script")
    End Sub

    ''' <summary>
    ''' Indexed by btnSave and btnCheckApp, so Activate can show only the button that fits the
    ''' current page.
    ''' </summary>
    Private pButtons(1) As ToolStripButton
    Private Const btnSave As Integer = 0
    Private Const btnCheckApp As Integer = 1

    Public Overrides Sub Activate(ByVal Path As String)
        Select Case Path
            Case ""
                Parent.WebBrowser.Visible = True
                ' Config is passed to GetHtml here but not for History. The Main text takes
                ' DatabaseName and the contact from it.
                Parent.WebBrowser.DocumentText = CStr(Tools.GetHtml(My.Resources.Resource.Main, Parent.Config))
                Parent.pnlToolbar.Visible = False
                Parent.pnlGap.Visible = False
                Parent.StatusLabel.Text = My.Resources.Resource.LblStart

            Case "cfg"
                With Parent.PropertyGrid
                    ' The grid edits Parent.Config in place, and the changes are written out only
                    ' when the save button runs OnAction.
                    .SelectedObject = Parent.Config
                    .Visible = True
                End With
                Parent.StatusLabel.Text = My.Resources.Resource.LblSetup
                Parent.pnlToolbar.Visible = True
                Parent.pnlGap.Visible = True
                pButtons(btnSave).Visible = True
                pButtons(btnCheckApp).Visible = False

            Case "cfg\history"
                Parent.WebBrowser.Visible = True
                Parent.WebBrowser.DocumentText = CStr(Tools.GetHtml(My.Resources.Resource.History))
                Parent.pnlToolbar.Visible = True
                Parent.pnlGap.Visible = True
                Parent.pnlToolbar.Visible = True
                Parent.pnlGap.Visible = True
                pButtons(btnSave).Visible = False
                pButtons(btnCheckApp).Visible = True
                Parent.StatusLabel.Text = My.Resources.Resource.LblListOfHistory
        End Select
    End Sub
    Public Overrides Sub DeActivate()
    End Sub
    Public Overrides Function OnAction(ByVal Action As ActionTypes, ByVal Tag As String) As Boolean
        Select Case Action
            Case ActionTypes.StripButtonClick
                Select Case Tag
                    ' End stops the whole application at once, so the Return after it never runs.
                    Case "!exit" : End : Return True
                    Case "save"
                        ' Saves the configuration document first and then the contact data, both
                        ' held by Parent.Config.
                        Parent.Config.Doc.Save()
                        Parent.Config.SaveContact()
                        Return True
                    Case "checkapp"
                        Parent.RunUpdateApp(True)
                        Return True
                End Select
        End Select
    End Function
End Class
