' Defines the data records and completion types used when calling an XML web service.
' TemplateInfo, MessageInfo, UploadInfo, FileInfo and ScriptInfo are plain property bags that
' XmlSerializer reads and writes in one XML namespace, so each public property name is also an
' element name in the message. Each CompletedEventArgs class holds the object array passed in at
' construction and exposes its first element as a typed value, after first throwing if the call
' failed or was cancelled. The delegates give the handler signatures for these completions.
' Operations that return nothing use the base AsyncCompletedEventArgs directly, so their handlers
' receive no result value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Dalroria
    
    ''' <summary>
    ''' Serializable allows runtime serialization, DebuggerStepThrough makes the debugger step over
    ''' these accessors, and XmlType puts the type in the service's XML namespace. Every record
    ''' class below repeats this attribute set, so a change to the namespace here changes the
    ''' qualified names XmlSerializer expects for this type only.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.312"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updates.example/")>  _
    Public Class TemplateInfo

        ''' <summary>
        ''' None of the backing fields is validated. Each holds exactly what the service or caller
        ''' last assigned, and string fields stay Nothing until they are set.
        ''' </summary>
        Private applicationCodeField As String

        Private applicationVersionField As String

        Private templateCodeField As String

        Private languageField As String

        ''' <summary>
        ''' Major, Minor and Build are independent integers that read 0 until they are assigned;
        ''' nothing in this class combines them, compares them or checks their order.
        ''' </summary>
        Private majorField As Integer

        Private minorField As Integer

        Private folderField As String

        Private descriptionField As String

        ''' <summary>
        ''' This is a Guid, which is a value type, so it can never be Nothing. A property with the
        ''' same name and type appears on every record class in this namespace, so a value read from
        ''' one record can be assigned directly to another.
        ''' </summary>
        Private fileNameUIDField As System.Guid

        Private buildField As Integer

        Private fileNameField As String

        ''' <summary>
        ''' Each property passes straight through to its field and has no side effects.
        ''' XmlSerializer maps records through these public read/write properties, so renaming one
        ''' changes the element name it reads and writes.
        ''' </summary>
        Public Property ApplicationCode() As String
            Get
                Return Me.applicationCodeField
            End Get
            Set
                Me.applicationCodeField = value
            End Set
        End Property

        Public Property ApplicationVersion() As String
            Get
                Return Me.applicationVersionField
            End Get
            Set
                Me.applicationVersionField = value
            End Set
        End Property

        Public Property TemplateCode() As String
            Get
                Return Me.templateCodeField
            End Get
            Set
                Me.templateCodeField = value
            End Set
        End Property

        Public Property Language() As String
            Get
                Return Me.languageField
            End Get
            Set
                Me.languageField = value
            End Set
        End Property

        ''' <summary>
        ''' Integer properties accept any Integer value; negative numbers and zero round-trip
        ''' unchanged because there is no range check.
        ''' </summary>
        Public Property Major() As Integer
            Get
                Return Me.majorField
            End Get
            Set
                Me.majorField = value
            End Set
        End Property

        Public Property Minor() As Integer
            Get
                Return Me.minorField
            End Get
            Set
                Me.minorField = value
            End Set
        End Property

        Public Property Folder() As String
            Get
                Return Me.folderField
            End Get
            Set
                Me.folderField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' This record has both a FileNameUID and a FileName, and nothing here keeps the two
        ''' consistent with each other.
        ''' </summary>
        Public Property FileNameUID() As System.Guid
            Get
                Return Me.fileNameUIDField
            End Get
            Set
                Me.fileNameUIDField = value
            End Set
        End Property

        Public Property Build() As Integer
            Get
                Return Me.buildField
            End Get
            Set
                Me.buildField = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This class has the same attribute set and the same XML namespace as TemplateInfo.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.312"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updates.example/")>  _
    Public Class MessageInfo

        ''' <summary>
        ''' MessageID and the type and state codes are bare integers rather than enums. Any Integer
        ''' round-trips unchanged, so the meaning of each code lies entirely with whoever sets and
        ''' reads it.
        ''' </summary>
        Private messageIDField As Integer

        Private fileNameUIDField As System.Guid

        ''' <summary>
        ''' Nothing in this class ties this value to another MessageInfo instance. It reads 0 when
        ''' it has not been set.
        ''' </summary>
        Private parentMessageIDField As Integer

        Private messageTypeField As Integer

        Private messageStateField As Integer

        Private subjectField As String

        ''' <summary>
        ''' Subject and Body are stored exactly as given, including Nothing or an empty string, with
        ''' no trimming and no length limit.
        ''' </summary>
        Private bodyField As String

        Public Property MessageID() As Integer
            Get
                Return Me.messageIDField
            End Get
            Set
                Me.messageIDField = value
            End Set
        End Property

        Public Property FileNameUID() As System.Guid
            Get
                Return Me.fileNameUIDField
            End Get
            Set
                Me.fileNameUIDField = value
            End Set
        End Property

        Public Property ParentMessageID() As Integer
            Get
                Return Me.parentMessageIDField
            End Get
            Set
                Me.parentMessageIDField = value
            End Set
        End Property

        Public Property MessageType() As Integer
            Get
                Return Me.messageTypeField
            End Get
            Set
                Me.messageTypeField = value
            End Set
        End Property

        Public Property MessageState() As Integer
            Get
                Return Me.messageStateField
            End Get
            Set
                Me.messageStateField = value
            End Set
        End Property

        Public Property Subject() As String
            Get
                Return Me.subjectField
            End Get
            Set
                Me.subjectField = value
            End Set
        End Property

        Public Property Body() As String
            Get
                Return Me.bodyField
            End Get
            Set
                Me.bodyField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This class has the same attribute set and XML namespace as the other record classes, and it
    ''' is the record returned by both upload-completion argument types below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.312"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updates.example/")>  _
    Public Class UploadInfo

        ''' <summary>
        ''' FileNameUID and FileUID are two separate Guid values. This class neither derives one
        ''' from the other nor checks that they differ.
        ''' </summary>
        Private fileNameUIDField As System.Guid

        Private fileUIDField As System.Guid

        ''' <summary>
        ''' FileName, FilePath, StoragePath and SourceFile are independent strings. Nothing here
        ''' joins them into a path or checks that they agree.
        ''' </summary>
        Private fileNameField As String

        Private filePathField As String

        Private storagePathField As String

        Private buildField As Integer

        ''' <summary>
        ''' Date is a value type, so an unset FileDate or UploadDate holds Date.MinValue rather than
        ''' Nothing.
        ''' </summary>
        Private fileDateField As Date

        ''' <summary>
        ''' Sizes are stored as Integer, so a size above Integer.MaxValue bytes cannot be held in
        ''' FileSize or UploadSize.
        ''' </summary>
        Private fileSizeField As Integer

        ''' <summary>
        ''' The MD5 value is kept only as text. This class neither computes it nor compares it with
        ''' any file contents.
        ''' </summary>
        Private fileMD5Field As String

        ''' <summary>
        ''' Uploaded reads False until it is set, and it is not linked to UploadSize or UploadDate;
        ''' all three must be assigned separately.
        ''' </summary>
        Private uploadedField As Boolean

        Private uploadSizeField As Integer

        Private uploadDateField As Date

        Private sourceFileField As String

        Private sourceFileTypeField As String

        Private checkIDField As Integer

        ''' <summary>
        ''' BasedOnBuild and Build are both plain integers; no rule here relates one to the other.
        ''' </summary>
        Private basedOnBuildField As Integer

        Private descriptionField As String

        Public Property FileNameUID() As System.Guid
            Get
                Return Me.fileNameUIDField
            End Get
            Set
                Me.fileNameUIDField = value
            End Set
        End Property

        Public Property FileUID() As System.Guid
            Get
                Return Me.fileUIDField
            End Get
            Set
                Me.fileUIDField = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property

        Public Property FilePath() As String
            Get
                Return Me.filePathField
            End Get
            Set
                Me.filePathField = value
            End Set
        End Property

        Public Property StoragePath() As String
            Get
                Return Me.storagePathField
            End Get
            Set
                Me.storagePathField = value
            End Set
        End Property

        Public Property Build() As Integer
            Get
                Return Me.buildField
            End Get
            Set
                Me.buildField = value
            End Set
        End Property

        Public Property FileDate() As Date
            Get
                Return Me.fileDateField
            End Get
            Set
                Me.fileDateField = value
            End Set
        End Property

        Public Property FileSize() As Integer
            Get
                Return Me.fileSizeField
            End Get
            Set
                Me.fileSizeField = value
            End Set
        End Property

        Public Property FileMD5() As String
            Get
                Return Me.fileMD5Field
            End Get
            Set
                Me.fileMD5Field = value
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the flag and does not update UploadDate or UploadSize.
        ''' </summary>
        Public Property Uploaded() As Boolean
            Get
                Return Me.uploadedField
            End Get
            Set
                Me.uploadedField = value
            End Set
        End Property

        Public Property UploadSize() As Integer
            Get
                Return Me.uploadSizeField
            End Get
            Set
                Me.uploadSizeField = value
            End Set
        End Property

        Public Property UploadDate() As Date
            Get
                Return Me.uploadDateField
            End Get
            Set
                Me.uploadDateField = value
            End Set
        End Property

        Public Property SourceFile() As String
            Get
                Return Me.sourceFileField
            End Get
            Set
                Me.sourceFileField = value
            End Set
        End Property

        Public Property SourceFileType() As String
            Get
                Return Me.sourceFileTypeField
            End Get
            Set
                Me.sourceFileTypeField = value
            End Set
        End Property

        Public Property CheckID() As Integer
            Get
                Return Me.checkIDField
            End Get
            Set
                Me.checkIDField = value
            End Set
        End Property

        Public Property BasedOnBuild() As Integer
            Get
                Return Me.basedOnBuildField
            End Get
            Set
                Me.basedOnBuildField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This class has the same attribute set and namespace as the other records. Its FileNameUID
    ''' has the same type as UploadInfo.FileNameUID, so the value can be copied across without
    ''' conversion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.312"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updates.example/")>  _
    Public Class FileInfo

        Private fileNameField As String

        Private filePathField As String

        Private applicationCodeField As String

        Private applicationVersionField As String

        Private descriptionField As String

        ''' <summary>
        ''' StorageName is a separate string from FileName and FilePath and is not computed from
        ''' them.
        ''' </summary>
        Private storageNameField As String

        Private fileNameUIDField As System.Guid

        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property

        Public Property FilePath() As String
            Get
                Return Me.filePathField
            End Get
            Set
                Me.filePathField = value
            End Set
        End Property

        Public Property ApplicationCode() As String
            Get
                Return Me.applicationCodeField
            End Get
            Set
                Me.applicationCodeField = value
            End Set
        End Property

        Public Property ApplicationVersion() As String
            Get
                Return Me.applicationVersionField
            End Get
            Set
                Me.applicationVersionField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        Public Property StorageName() As String
            Get
                Return Me.storageNameField
            End Get
            Set
                Me.storageNameField = value
            End Set
        End Property

        Public Property FileNameUID() As System.Guid
            Get
                Return Me.fileNameUIDField
            End Get
            Set
                Me.fileNameUIDField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This class has the same attribute set and namespace as the other records, with a database
    ''' name and script name in place of TemplateInfo's template fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.312"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://updates.example/")>  _
    Public Class ScriptInfo

        Private applicationCodeField As String

        Private applicationVersionField As String

        Private databaseNameField As String

        Private scriptNameField As String

        Private folderField As String

        Private descriptionField As String

        Private fileNameUIDField As System.Guid

        Public Property ApplicationCode() As String
            Get
                Return Me.applicationCodeField
            End Get
            Set
                Me.applicationCodeField = value
            End Set
        End Property

        Public Property ApplicationVersion() As String
            Get
                Return Me.applicationVersionField
            End Get
            Set
                Me.applicationVersionField = value
            End Set
        End Property

        Public Property DatabaseName() As String
            Get
                Return Me.databaseNameField
            End Get
            Set
                Me.databaseNameField = value
            End Set
        End Property

        Public Property ScriptName() As String
            Get
                Return Me.scriptNameField
            End Get
            Set
                Me.scriptNameField = value
            End Set
        End Property

        Public Property Folder() As String
            Get
                Return Me.folderField
            End Get
            Set
                Me.folderField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        Public Property FileNameUID() As System.Guid
            Get
                Return Me.fileNameUIDField
            End Get
            Set
                Me.fileNameUIDField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' These completion arguments carry no XmlType or Serializable attribute, because they are
    ''' passed to handlers in memory and are not mapped to XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckIdentityCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The array passed to the constructor is stored by reference, not copied. Only element 0
        ''' is ever read, and any later change to that array is visible through Result.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly can create these arguments. The
        ''' base constructor records the exception, the cancellation flag and the user state that
        ''' RaiseExceptionIfNecessary later checks.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' This check must run before indexing. A cancelled call throws
                ' InvalidOperationException, and a failed call throws TargetInvocationException
                ' wrapping the stored exception, so results is read only for a call that completed
                ' normally.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType on a Nothing element to Boolean gives False, so a
                ' missing value reads as False. A results array that is Nothing or empty throws
                ' instead of returning a value.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetProjectsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' The value is returned as a raw XmlNode rather than a typed record, so callers walk the
        ''' XML themselves. The result is Nothing if element 0 is Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As System.Xml.XmlNode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Xml.XmlNode)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Xml.XmlNode
            Get
                ' As in the other argument classes, this throws for a cancelled or failed call
                ' before element 0 is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Xml.XmlNode)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class NewTemplatesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Element 0 is cast to a TemplateInfo array. A Nothing element gives Nothing, not an empty
        ''' array, so check the result before looping over it.
        ''' </summary>
        Public ReadOnly Property Templates() As TemplateInfo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),TemplateInfo())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class NewScriptsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This follows the same pattern as Templates. A Nothing element gives a Nothing array, and
        ''' an element of a different type throws InvalidCastException.
        ''' </summary>
        Public ReadOnly Property Scripts() As ScriptInfo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ScriptInfo())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class NewFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This also casts element 0, here to a FileInfo array, and a Nothing element likewise
        ''' gives Nothing.
        ''' </summary>
        Public ReadOnly Property Files() As FileInfo()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),FileInfo())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PrepareUploadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Element 0 is returned as a single UploadInfo. ConfirmUploadCompletedEventArgs has the
        ''' same shape, but the two are distinct types with distinct handler delegates.
        ''' </summary>
        Public ReadOnly Property U() As UploadInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UploadInfo)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConfirmUploadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This getter is the same as PrepareUploadCompletedEventArgs.U and throws for a cancelled
        ''' or failed call before casting element 0.
        ''' </summary>
        Public ReadOnly Property U() As UploadInfo
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),UploadInfo)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A handler with this signature receives the sender plus arguments whose Result property
    ''' throws if the call failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub CheckIdentityCompletedEventHandler(ByVal sender As Object, ByVal e As CheckIdentityCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub GetProjectsCompletedEventHandler(ByVal sender As Object, ByVal e As GetProjectsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub GetFilesCompletedEventHandler(ByVal sender As Object, ByVal e As GetFilesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub NewTemplatesCompletedEventHandler(ByVal sender As Object, ByVal e As NewTemplatesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub NewScriptsCompletedEventHandler(ByVal sender As Object, ByVal e As NewScriptsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub NewFilesCompletedEventHandler(ByVal sender As Object, ByVal e As NewFilesCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub PrepareUploadCompletedEventHandler(ByVal sender As Object, ByVal e As PrepareUploadCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub ConfirmUploadCompletedEventHandler(ByVal sender As Object, ByVal e As ConfirmUploadCompletedEventArgs)

    ''' <summary>
    ''' From here on, handlers receive the base AsyncCompletedEventArgs, which has no result
    ''' property. They can only inspect Error, Cancelled and UserState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub CheckFilesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub UnCheckFilesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub RemoveFilesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub ChangeFlagsCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub FlagFilesCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub SaveContactCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub PostMessageCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub UploadDataCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    ''' <summary>
    ''' Like the delegates above it, this one carries no result, so a handler learns of success only
    ''' from Error being Nothing and Cancelled being False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub CreateBuildCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

End Namespace
