' Keeps an XML settings file beside the running executable and reads and writes it as element and
' attribute string pairs under one root. The constructor only chooses the file path. Open must run
' before the indexer or Save, because Open creates the XmlDocument. Save then writes back to the
' chosen path.
Imports System.Xml
Imports System.IO
Imports System.Reflection

Public Class ConfigDocument
  Private _pCfgDoc As XmlDocument
  Private _pCfgFile As String

  Sub New(ByVal ConfigName As String, ByVal form As MainForm)
    Dim filename, configPath As String

    configPath = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)

    If String.IsNullOrEmpty(ConfigName) Then
      ' With no name given, holding Ctrl while this object is created lets the user pick among
      ' config*.xml files; otherwise config.xml is used.
      If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
        filename = SelectConfig(configPath, form)
        ' SelectConfig may return a full path, and Path.Combine keeps a rooted path unchanged.
        _pCfgFile = Path.Combine(configPath, filename)
      Else
        _pCfgFile = Path.Combine(configPath, "config.xml")
      End If
    Else
      filename = ConfigName & ".xml"
      ' A name such as Test resolves to Test.xml in the executable folder.
      _pCfgFile = Path.Combine(configPath, filename)
    End If
  End Sub


  Function SelectConfig(ByVal dir As String, ByVal form As MainForm) As String

    Dim files() As String = System.IO.Directory.GetFiles(dir, "config*.xml")
    Dim filename, db As String

    ' A single match is returned as its full path without showing the dialog.
    If files.Length = 1 Then
      filename = files(0)
    Else
      Dim frm As New frmSelectDB

      frm.Text = "Select config"
      frm.ComboBox1.Items.Add("(default)")

      For Each file As String In files
        ' Strips the six-character "config" prefix, so configTest.xml is listed as Test;
        ' config.xml gives an empty suffix and is covered by "(default)".
        db = Path.GetFileNameWithoutExtension(file).Substring(6)
        If Not String.IsNullOrEmpty(db) Then
          frm.ComboBox1.Items.Add(db)
        End If
      Next

      frm.ComboBox1.SelectedIndex = 0
      If frm.ShowDialog(form) = DialogResult.OK Then
        db = CStr(frm.ComboBox1.SelectedItem)
        If db = "(default)" Then
          filename = "config.xml"
        Else
          filename = "config" & db & ".xml"
        End If
      Else
        ' Cancelling the dialog falls back to the default file.
        filename = "config.xml"
      End If
    End If
    Return filename
  End Function


  Function Open() As Boolean
    _pCfgDoc = New XmlDocument()
    If File.Exists(_pCfgFile) Then
      _pCfgDoc.Load(_pCfgFile)
      Open = True
    Else
      ' A missing file yields an empty CONFIG root and False, so later writes still work and Save
      ' creates the file.
      _pCfgDoc.InnerXml = "<CONFIG></CONFIG>"
      Open = False
    End If
  End Function


  Sub Save()
    Try
      _pCfgDoc.Save(_pCfgFile)
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Config.Save")
    End Try
  End Sub


  Default Property Item(ByVal element As String, ByVal attribute As String) As String
    Get
      ' A missing element or attribute raises inside the Return, which is skipped, so the getter
      ' returns Nothing.
      On Error Resume Next
      Return _pCfgDoc.DocumentElement.SelectSingleNode(element).Attributes(attribute).Value
    End Get
    Set(ByVal vNewValue As String)
      On Error Resume Next
      Dim root As XmlElement
      Dim e As XmlNode
      Dim x As XmlAttribute

      root = _pCfgDoc.DocumentElement
      ' element is an XPath evaluated relative to the root; if nothing matches, a child with that
      ' name is appended.
      e = root.SelectSingleNode(element)
      If e Is Nothing Then
        e = _pCfgDoc.CreateElement(element)
        root.AppendChild(e)
      End If
      x = e.Attributes(attribute)
      If x Is Nothing Then
        x = _pCfgDoc.CreateAttribute(attribute)
        e.Attributes.Append(x)
      End If
      x.Value = vNewValue
    End Set
  End Property

  ReadOnly Property ConfigFile() As String
    Get
      Return Path.GetFileName(_pCfgFile)
    End Get
  End Property

End Class
