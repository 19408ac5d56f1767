''' <summary>
''' Base for modules hosted by MainForm. A subclass fills pName, pTag and pIcon and implements
''' Activate, DeActivate and OnAction. ConnectTo must run first: it stores the form's tree, list,
''' toolbar and context menu, and it adds a tree node for the module. IconIndex, AddButton and the
''' separator helpers rely on those stored references. User actions arrive through HandleAction,
''' which passes them to OnAction. Items the module adds are tagged as its lowercased tag, a
''' backslash, then an item tag, so each item can be traced back to its module.
''' </summary>
Public MustInherit Class Plugin


#Region " Events "

    Public Enum ActionTypes
        StripButtonClick
        ListViewItemChecked
        ListViewItemUnChecked
        ListViewItemDoubleClicked
        ListViewSelectionChanged
        TreeNodeExpand
        BackgroundProcessStarted
        BackgroundProcessCompleted
        FormActivated
        TabControlSelectedIndexChanged
    End Enum

    Protected pName As String
    Protected pTag As String
    Protected pIcon As String

    Public ReadOnly Property Name() As String
        Get
            Return pName
        End Get
    End Property

    Public ReadOnly Property Icon() As String
        Get
            Return pIcon
        End Get
    End Property

    Public ReadOnly Property Tag() As String
        Get
            ' Lowercased on every read, so the module prefix in any node or item tag built from
            ' this property is lowercase.
            Return LCase(pTag)
        End Get
    End Property

    Public Sub HandleAction(ByVal Action As ActionTypes, ByVal Tag As String)

        ' OnAction returning False means the module does not recognise the command, and that
        ' becomes an exception naming the module and the rejected tag.
        If Not (OnAction(Action, Tag)) Then
            Throw New Exception(String.Format("module {0}: unknown command {1}", Me.Tag, Tag))
        End If

    End Sub

    Public MustOverride Sub Activate(ByVal Path As String)
    Public MustOverride Sub DeActivate()
    Public MustOverride Function OnAction(ByVal Action As ActionTypes, ByVal Tag As String) As Boolean

#End Region

    Private pParent As MainForm
    Private pTree As TreeView
    Private pStrip As ToolStrip
    Private pContext As ContextMenuStrip
    Private pList As ListView
    Public RootNode As TreeNode
    Public Sub ConnectTo(ByVal Parent As MainForm)

        pParent = Parent
        pTree = Parent.TreeView
        pList = Parent.ListView
        pStrip = Parent.ToolStrip
        pContext = Parent.ContextStrip

        Dim Node As New TreeNode(Me.Name, IconIndex(Icon), IconIndex(Icon))
        Node.Tag = Me.Tag

        ' The first module connected becomes the single top node. Each later module nests under
        ' that first node, which is expanded so the new child is visible.
        If pTree.Nodes.Count = 0 Then
            pTree.Nodes.Add(Node)
        Else
            pTree.Nodes(0).Nodes.Add(Node)
            pTree.Nodes(0).Expand()
        End If

        RootNode = Node

    End Sub

    Public ReadOnly Property Parent() As MainForm
        Get
            Return pParent
        End Get
    End Property

    Public ReadOnly Property Strip() As ToolStrip
        Get
            Return pStrip
        End Get
    End Property

    Public ReadOnly Property Context() As ContextMenuStrip
        Get
            Return pContext
        End Get
    End Property
    Public Enum MenuTypes
        Top
        Context
        TopAndContext
    End Enum
    ''' <summary>
    ''' For TopAndContext two distinct buttons are created. The method returns only the toolbar one,
    ''' because the second Select overwrites Button. The context button shows Text as its label,
    ''' while the toolbar button shows it only as a tooltip. For example, module tag "files" and Tag
    ''' "open" give "files\open".
    ''' </summary>
    Public Function AddButton(ByVal Tag As String, ByVal Text As String, ByVal Icon As String, Optional ByVal Menu As MenuTypes = MenuTypes.Top) As System.Windows.Forms.ToolStripButton

        Dim Button As System.Windows.Forms.ToolStripButton = Nothing

        Select Case Menu
            Case MenuTypes.Context, MenuTypes.TopAndContext
                Button = New System.Windows.Forms.ToolStripButton
                Button.Tag = Me.Tag & "\" & Tag
                Button.ImageIndex = IconIndex(Icon)
                Button.Text = Text
                Button.Visible = True
                Me.Context.Items.Add(Button)
        End Select

        Select Case Menu
            Case MenuTypes.Top, MenuTypes.TopAndContext
                Button = New System.Windows.Forms.ToolStripButton
                Button.Tag = Me.Tag & "\" & Tag
                Button.ImageIndex = IconIndex(Icon)
                Button.ToolTipText = Text
                Button.Visible = True
                Me.Strip.Items.Add(Button)
        End Select

        Return Button

    End Function

    Public Function AddSeparator() As System.Windows.Forms.ToolStripSeparator

        Dim Sep As New ToolStripSeparator
        ' The tag is the module prefix with an empty item part, for example "files\".
        Sep.Tag = Me.Tag & "\"
        Me.Strip.Items.Add(Sep)
        Return Sep

    End Function

    Public Function AddContextSeparator() As System.Windows.Forms.ToolStripSeparator

        Dim Sep As New ToolStripSeparator
        Sep.Tag = Me.Tag & "\"
        Me.Context.Items.Add(Sep)
        Return Sep

    End Function

    Public Function IconIndex(ByVal Name As String) As Integer

        ' A numeric string is used directly as the index, so "3" gives 3. Any other string is
        ' looked up as an image-list key, and an unknown key yields -1.
        If IsNumeric(Name) Then
            Return CInt(Name)
        Else
            Return pParent.ImageList.Images.IndexOfKey(Name)
        End If

    End Function


End Class
