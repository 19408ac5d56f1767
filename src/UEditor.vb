' Supplies property-grid editors that open a modal dialog instead of a text box. One picks a
' folder; the other picks a file, with a filter taken from a FileTypeAttribute placed on the class
' being edited. Both pass the current string value to the dialog and return whatever path the
' dialog holds afterwards, and neither paints a preview.
Imports System.Drawing.Design

Public Class FolderEditor : Inherits UITypeEditor
    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Using DLG As New FolderBrowserDialog
            DLG.SelectedPath = CType(value, String)
            ' The dialog result is not checked, so the returned path is whatever SelectedPath
            ' holds after the dialog closes.
            DLG.ShowDialog()
            Return DLG.SelectedPath
        End Using
    End Function
    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class

Public Class FileEditor : Inherits UITypeEditor
    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' The attribute is looked up on the edited object's type, not on the property, and only
        ' its first entry is used; FileType("xml") gives the filter "*.xml|*.xml".
        Dim Ft As String = CType(System.Attribute.GetCustomAttribute(context.Instance.GetType, GetType(FileTypeAttribute)), FileTypeAttribute).FileType(0)
        Using DLG As New OpenFileDialog
            DLG.FileName = CType(value, String)
            DLG.Filter = "*." & Ft & "|*." & Ft
            DLG.FilterIndex = 0
            DLG.ShowDialog()
            Return DLG.FileName
        End Using
    End Function
    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function
    Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class

Public Class FileTypeAttribute : Inherits Attribute
    Private pFileType(0) As String
    Public Sub New(ByVal value As String)
        pFileType(0) = value
    End Sub
    Public ReadOnly Property FileType() As String()
        Get
            Return pFileType
        End Get
    End Property
End Class
