' A SOAP client for a remote project and file service, built on the WSE 3 client protocol so that
' outgoing messages pass through that library's message pipeline. Each remote operation gets a
' blocking method that calls Invoke and an asynchronous pair whose callback raises a matching
' Completed event. Operations that return data hand the results to typed event arguments, and the
' others report only an error, a cancellation flag and the caller's state object. The Url and
' UseDefaultCredentials wrappers share one flag so that credentials switched on automatically for
' a local endpoint are switched off again when the address moves elsewhere. The client itself
' enforces no order among calls such as PrepareUpload, UploadData and ConfirmUpload.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports Microsoft.Web.Services3

Namespace Dalroria
    
    ''' <summary>
    ''' The binding attribute names the SOAP binding that every operation below belongs to, and
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ProjectServiceSoap", [Namespace]:="http://dalroria.cz/")>  _
    Public Class ProjectServiceWse
        Inherits Microsoft.Web.Services3.WebServicesClientProtocol
        
        ''' <summary>
        ''' Each OperationCompleted field caches the delegate passed to InvokeAsync for one
        ''' operation. It is created on the first asynchronous call and reused afterwards, so
        ''' repeated calls do not allocate a new delegate each time.
        ''' </summary>
        Private CheckIdentityOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProjectsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UnCheckFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RemoveFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FlagFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateBuildOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ChangeFlagsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NewTemplatesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NewScriptsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NewFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PrepareUploadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UploadDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConfirmUploadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PostMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveContactOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Is True once the caller has assigned UseDefaultCredentials or the starting URL was not
        ''' local. While it is False, moving Url from a local address to a remote one turns default
        ''' credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the endpoint and decides whether to send the current Windows credentials. They are
        ''' sent only for a localhost endpoint on a port of 1024 or above.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url instead of MyBase.Url runs the shadowing setter below, so
            ' the credential reset logic applies even to this first assignment.
            Me.Url = "http://manager.dalroria.example/xml/projectservice.asmx"
            ' The host assigned above is not localhost, so the Else branch runs and the flag
            ' becomes True. With an address such as a localhost URL on port 8080, the first branch
            ' would run instead.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowing setter, which sets the flag to True.
                ' The next line must follow it to put the flag back to False, because these
                ' credentials were turned on automatically and not by the caller.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that changing the address can undo automatic credentials.
        ''' Reads pass straight through to the base value.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current address is local, the caller never
                ' set credentials, and the new address is not local. For example, moving from a
                ' localhost address on port 8080 to a remote host turns credentials off. Moving to
                ' another local address, or moving after the caller set credentials, leaves them
                ' unchanged.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base value is replaced only after the check, because the check must read the
                ' old address from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that the class can tell whether a credential choice came
        ''' from the caller. Any assignment, including False, marks the choice as explicit, and from
        ''' then on the Url setter never changes it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from the completion callback of CheckIdentityAsync on the context captured by
        ''' InvokeAsync. A handler must be attached before the call finishes, otherwise the result
        ''' is silently dropped.
        ''' </summary>
        Public Event CheckIdentityCompleted As CheckIdentityCompletedEventHandler
        
        Public Event GetProjectsCompleted As GetProjectsCompletedEventHandler
        
        Public Event GetFilesCompleted As GetFilesCompletedEventHandler
        
        Public Event CheckFilesCompleted As CheckFilesCompletedEventHandler
        
        Public Event UnCheckFilesCompleted As UnCheckFilesCompletedEventHandler
        
        Public Event RemoveFilesCompleted As RemoveFilesCompletedEventHandler
        
        Public Event FlagFilesCompleted As FlagFilesCompletedEventHandler
        
        Public Event CreateBuildCompleted As CreateBuildCompletedEventHandler
        
        Public Event ChangeFlagsCompleted As ChangeFlagsCompletedEventHandler
        
        Public Event NewTemplatesCompleted As NewTemplatesCompletedEventHandler
        
        Public Event NewScriptsCompleted As NewScriptsCompletedEventHandler
        
        Public Event NewFilesCompleted As NewFilesCompletedEventHandler
        
        Public Event PrepareUploadCompleted As PrepareUploadCompletedEventHandler
        
        Public Event UploadDataCompleted As UploadDataCompletedEventHandler
        
        Public Event ConfirmUploadCompleted As ConfirmUploadCompletedEventHandler
        
        Public Event PostMessageCompleted As PostMessageCompletedEventHandler
        
        Public Event SaveContactCompleted As SaveContactCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal wrapped style: the request and response are single XML elements named
        ''' after the operation and hold its parameters as child elements. The first string is the
        ''' SOAPAction header value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CheckIdentity", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckIdentity() As Boolean
            ' Invoke finds this method's SOAP metadata by the name passed in, so the string must
            ' equal the method name. The empty array, New Object(-1) {}, sends the operation with
            ' no parameters. A SOAP fault from the server surfaces here as an exception.
            Dim results() As Object = Me.Invoke("CheckIdentity", New Object(-1) {})
            ' The results array holds the return value first, followed by any ByRef values. Here
            ' only the return value is present.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Passing Nothing as the user state means the call cannot later be singled out by
        ''' CancelAsync.
        ''' </summary>
        Public Overloads Sub CheckIdentityAsync()
            Me.CheckIdentityAsync(Nothing)
        End Sub
        
        Public Overloads Sub CheckIdentityAsync(ByVal userState As Object)
            ' The delegate is created lazily the first time it is needed and kept for later calls.
            If (Me.CheckIdentityOperationCompleted Is Nothing) Then
                Me.CheckIdentityOperationCompleted = AddressOf Me.OnCheckIdentityOperationCompleted
            End If
            ' Returns at once. The response is delivered later to
            ' OnCheckIdentityOperationCompleted together with userState.
            Me.InvokeAsync("CheckIdentity", New Object(-1) {}, Me.CheckIdentityOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the asynchronous call finishes. It repackages the base class's completion data
        ''' as the event arguments for this operation.
        ''' </summary>
        Private Sub OnCheckIdentityOperationCompleted(ByVal arg As Object)
            ' CheckIdentityCompletedEvent is the hidden delegate field behind the event. It is
            ' Nothing when no handler is attached, and in that case the outcome, including any
            ' error, is discarded.
            If (Not (Me.CheckIdentityCompletedEvent) Is Nothing) Then
                ' The base class always passes InvokeCompletedEventArgs to this callback, so the
                ' cast cannot fail here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged. When Error is
                ' set, reading the result from the typed arguments is expected to throw rather
                ' than return a value.
                RaiseEvent CheckIdentityCompleted(Me, New CheckIdentityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/GetProjects", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProjects() As System.Xml.XmlNode
            Dim results() As Object = Me.Invoke("GetProjects", New Object(-1) {})
            ' The response body is returned as a raw XmlNode rather than mapped to typed objects,
            ' so callers must navigate the XML themselves.
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        Public Overloads Sub GetProjectsAsync()
            Me.GetProjectsAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetProjectsAsync(ByVal userState As Object)
            If (Me.GetProjectsOperationCompleted Is Nothing) Then
                Me.GetProjectsOperationCompleted = AddressOf Me.OnGetProjectsOperationCompleted
            End If
            Me.InvokeAsync("GetProjects", New Object(-1) {}, Me.GetProjectsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Follows the same callback pattern as CheckIdentity. The project XML reaches handlers
        ''' through GetProjectsCompletedEventArgs.
        ''' </summary>
        Private Sub OnGetProjectsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProjectsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProjectsCompleted(Me, New GetProjectsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/GetFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFiles(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer) As System.Xml.XmlNode
            ' The order of elements in the argument array must match the parameter order of this
            ' method's signature, because Invoke maps the values to SOAP elements by position.
            Dim results() As Object = Me.Invoke("GetFiles", New Object() {ApplicationCode, ApplicationVersion, Build})
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        Public Overloads Sub GetFilesAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer)
            Me.GetFilesAsync(ApplicationCode, ApplicationVersion, Build, Nothing)
        End Sub
        
        ''' <summary>
        ''' The three query values are captured in a new array at call time, so changing the
        ''' caller's variables afterwards does not affect the request.
        ''' </summary>
        Public Overloads Sub GetFilesAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer, ByVal userState As Object)
            If (Me.GetFilesOperationCompleted Is Nothing) Then
                Me.GetFilesOperationCompleted = AddressOf Me.OnGetFilesOperationCompleted
            End If
            Me.InvokeAsync("GetFiles", New Object() {ApplicationCode, ApplicationVersion, Build}, Me.GetFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The file listing XML is passed to handlers through GetFilesCompletedEventArgs, built
        ''' from the raw Results array.
        ''' </summary>
        Private Sub OnGetFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFilesCompleted(Me, New GetFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CheckFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub CheckFiles(ByVal FileUIDs() As String)
            ' There is no return value, so the result of Invoke is ignored. Success means only
            ' that no exception was thrown.
            Me.Invoke("CheckFiles", New Object() {FileUIDs})
        End Sub
        
        Public Overloads Sub CheckFilesAsync(ByVal FileUIDs() As String)
            Me.CheckFilesAsync(FileUIDs, Nothing)
        End Sub
        
        ''' <summary>
        ''' The FileUIDs array is passed by reference into the argument array and serialized when
        ''' the request is sent, so it should not be modified until the call completes.
        ''' </summary>
        Public Overloads Sub CheckFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.CheckFilesOperationCompleted Is Nothing) Then
                Me.CheckFilesOperationCompleted = AddressOf Me.OnCheckFilesOperationCompleted
            End If
            Me.InvokeAsync("CheckFiles", New Object() {FileUIDs}, Me.CheckFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' This operation returns nothing, so plain AsyncCompletedEventArgs is used and handlers
        ''' can check only Error and Cancelled.
        ''' </summary>
        Private Sub OnCheckFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/UnCheckFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UnCheckFiles(ByVal FileUIDs() As String)
            ' Sends the same shape of request as CheckFiles, a single string array of identifiers,
            ' but under a different operation name.
            Me.Invoke("UnCheckFiles", New Object() {FileUIDs})
        End Sub
        
        Public Overloads Sub UnCheckFilesAsync(ByVal FileUIDs() As String)
            Me.UnCheckFilesAsync(FileUIDs, Nothing)
        End Sub
        
        Public Overloads Sub UnCheckFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.UnCheckFilesOperationCompleted Is Nothing) Then
                Me.UnCheckFilesOperationCompleted = AddressOf Me.OnUnCheckFilesOperationCompleted
            End If
            Me.InvokeAsync("UnCheckFiles", New Object() {FileUIDs}, Me.UnCheckFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Reports only success, error or cancellation. No data comes back from the server.
        ''' </summary>
        Private Sub OnUnCheckFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.UnCheckFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UnCheckFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/RemoveFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemoveFiles(ByVal FileUIDs() As String)
            ' A Nothing array is serialized as a missing or nil element. How the server treats
            ' that is decided on the server side.
            Me.Invoke("RemoveFiles", New Object() {FileUIDs})
        End Sub
        
        Public Overloads Sub RemoveFilesAsync(ByVal FileUIDs() As String)
            Me.RemoveFilesAsync(FileUIDs, Nothing)
        End Sub
        
        Public Overloads Sub RemoveFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.RemoveFilesOperationCompleted Is Nothing) Then
                Me.RemoveFilesOperationCompleted = AddressOf Me.OnRemoveFilesOperationCompleted
            End If
            Me.InvokeAsync("RemoveFiles", New Object() {FileUIDs}, Me.RemoveFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Follows the same completion pattern as the other operations that return nothing.
        ''' </summary>
        Private Sub OnRemoveFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RemoveFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/FlagFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FlagFiles(ByVal FileUIDs() As String, ByVal Operation As Integer)
            ' Operation is sent as a plain integer and its meaning is defined by the server. The
            ' client passes it through unchecked.
            Me.Invoke("FlagFiles", New Object() {FileUIDs, Operation})
        End Sub
        
        Public Overloads Sub FlagFilesAsync(ByVal FileUIDs() As String, ByVal Operation As Integer)
            Me.FlagFilesAsync(FileUIDs, Operation, Nothing)
        End Sub
        
        Public Overloads Sub FlagFilesAsync(ByVal FileUIDs() As String, ByVal Operation As Integer, ByVal userState As Object)
            If (Me.FlagFilesOperationCompleted Is Nothing) Then
                Me.FlagFilesOperationCompleted = AddressOf Me.OnFlagFilesOperationCompleted
            End If
            Me.InvokeAsync("FlagFiles", New Object() {FileUIDs, Operation}, Me.FlagFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Handlers receive no data back, only whether the flag change failed or was cancelled.
        ''' </summary>
        Private Sub OnFlagFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.FlagFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FlagFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CreateBuild", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub CreateBuild(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean)
            ' IsBeta is serialized as an XML boolean alongside the application code and version.
            Me.Invoke("CreateBuild", New Object() {ApplicationCode, ApplicationVersion, IsBeta})
        End Sub
        
        Public Overloads Sub CreateBuildAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean)
            Me.CreateBuildAsync(ApplicationCode, ApplicationVersion, IsBeta, Nothing)
        End Sub
        
        Public Overloads Sub CreateBuildAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean, ByVal userState As Object)
            If (Me.CreateBuildOperationCompleted Is Nothing) Then
                Me.CreateBuildOperationCompleted = AddressOf Me.OnCreateBuildOperationCompleted
            End If
            Me.InvokeAsync("CreateBuild", New Object() {ApplicationCode, ApplicationVersion, IsBeta}, Me.CreateBuildOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' No build identifier comes back through this callback. Callers that need one must query
        ''' the server separately, for example through GetFiles.
        ''' </summary>
        Private Sub OnCreateBuildOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateBuildCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateBuildCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/ChangeFlags", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ChangeFlags(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer)
            ' Command and Parameter are passed through as integers. Their pairing is defined by
            ' the server.
            Me.Invoke("ChangeFlags", New Object() {ApplicationCode, ApplicationVersion, Command, Parameter})
        End Sub
        
        Public Overloads Sub ChangeFlagsAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer)
            Me.ChangeFlagsAsync(ApplicationCode, ApplicationVersion, Command, Parameter, Nothing)
        End Sub
        
        Public Overloads Sub ChangeFlagsAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer, ByVal userState As Object)
            If (Me.ChangeFlagsOperationCompleted Is Nothing) Then
                Me.ChangeFlagsOperationCompleted = AddressOf Me.OnChangeFlagsOperationCompleted
            End If
            Me.InvokeAsync("ChangeFlags", New Object() {ApplicationCode, ApplicationVersion, Command, Parameter}, Me.ChangeFlagsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses the same completion pattern as the other operations that return nothing.
        ''' </summary>
        Private Sub OnChangeFlagsOperationCompleted(ByVal arg As Object)
            If (Not (Me.ChangeFlagsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ChangeFlagsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewTemplates", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewTemplates(ByRef Templates() As TemplateInfo)
            ' Templates is a ByRef parameter and the operation has no return value, so results(0)
            ' holds the array sent back by the server.
            Dim results() As Object = Me.Invoke("NewTemplates", New Object() {Templates})
            ' The caller's variable is replaced with the server's array, not updated element by
            ' element. Any other references to the old array still see the values sent.
            Templates = CType(results(0),TemplateInfo())
        End Sub
        
        Public Overloads Sub NewTemplatesAsync(ByVal Templates() As TemplateInfo)
            Me.NewTemplatesAsync(Templates, Nothing)
        End Sub
        
        ''' <summary>
        ''' Unlike the blocking form, Templates is ByVal here, so the caller's variable is not
        ''' updated. The array sent back by the server is available only through the event
        ''' arguments.
        ''' </summary>
        Public Overloads Sub NewTemplatesAsync(ByVal Templates() As TemplateInfo, ByVal userState As Object)
            If (Me.NewTemplatesOperationCompleted Is Nothing) Then
                Me.NewTemplatesOperationCompleted = AddressOf Me.OnNewTemplatesOperationCompleted
            End If
            Me.InvokeAsync("NewTemplates", New Object() {Templates}, Me.NewTemplatesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The server's updated template array reaches handlers through
        ''' NewTemplatesCompletedEventArgs, built from the Results array.
        ''' </summary>
        Private Sub OnNewTemplatesOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewTemplatesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NewTemplatesCompleted(Me, New NewTemplatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewScripts", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewScripts(ByRef Scripts() As ScriptInfo)
            ' Works the same way as NewTemplates: the server's version of the script array
            ' replaces the caller's reference.
            Dim results() As Object = Me.Invoke("NewScripts", New Object() {Scripts})
            Scripts = CType(results(0),ScriptInfo())
        End Sub
        
        Public Overloads Sub NewScriptsAsync(ByVal Scripts() As ScriptInfo)
            Me.NewScriptsAsync(Scripts, Nothing)
        End Sub
        
        Public Overloads Sub NewScriptsAsync(ByVal Scripts() As ScriptInfo, ByVal userState As Object)
            If (Me.NewScriptsOperationCompleted Is Nothing) Then
                Me.NewScriptsOperationCompleted = AddressOf Me.OnNewScriptsOperationCompleted
            End If
            Me.InvokeAsync("NewScripts", New Object() {Scripts}, Me.NewScriptsOperationCompleted, userState)
        End Sub
        
        Private Sub OnNewScriptsOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewScriptsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NewScriptsCompleted(Me, New NewScriptsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewFiles(ByRef Files() As FileInfo)
            ' The returned FileInfo array replaces the caller's reference, so values filled in by
            ' the server appear in the caller's variable after the call.
            Dim results() As Object = Me.Invoke("NewFiles", New Object() {Files})
            Files = CType(results(0),FileInfo())
        End Sub
        
        Public Overloads Sub NewFilesAsync(ByVal Files() As FileInfo)
            Me.NewFilesAsync(Files, Nothing)
        End Sub
        
        Public Overloads Sub NewFilesAsync(ByVal Files() As FileInfo, ByVal userState As Object)
            If (Me.NewFilesOperationCompleted Is Nothing) Then
                Me.NewFilesOperationCompleted = AddressOf Me.OnNewFilesOperationCompleted
            End If
            Me.InvokeAsync("NewFiles", New Object() {Files}, Me.NewFilesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The server's file array is available to handlers only through
        ''' NewFilesCompletedEventArgs.
        ''' </summary>
        Private Sub OnNewFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NewFilesCompleted(Me, New NewFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/PrepareUpload", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PrepareUpload(ByRef U As UploadInfo)
            ' U goes out and comes back. After the call the caller's variable points to a new
            ' UploadInfo deserialized from the response, not the object that was passed in.
            Dim results() As Object = Me.Invoke("PrepareUpload", New Object() {U})
            U = CType(results(0),UploadInfo)
        End Sub
        
        Public Overloads Sub PrepareUploadAsync(ByVal U As UploadInfo)
            Me.PrepareUploadAsync(U, Nothing)
        End Sub
        
        ''' <summary>
        ''' The async form takes U ByVal, so the server's completed UploadInfo is reached only
        ''' through PrepareUploadCompletedEventArgs.
        ''' </summary>
        Public Overloads Sub PrepareUploadAsync(ByVal U As UploadInfo, ByVal userState As Object)
            If (Me.PrepareUploadOperationCompleted Is Nothing) Then
                Me.PrepareUploadOperationCompleted = AddressOf Me.OnPrepareUploadOperationCompleted
            End If
            Me.InvokeAsync("PrepareUpload", New Object() {U}, Me.PrepareUploadOperationCompleted, userState)
        End Sub
        
        Private Sub OnPrepareUploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.PrepareUploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PrepareUploadCompleted(Me, New PrepareUploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base64Binary data type sends the byte array as base64 text, which is about a third
        ''' larger than the raw bytes: 3000 bytes become 4000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/UploadData", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UploadData(ByVal UID As System.Guid, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte)
            ' The whole array is sent in one SOAP message. A Guid value is serialized in its
            ' standard text form.
            Me.Invoke("UploadData", New Object() {UID, Data})
        End Sub
        
        Public Overloads Sub UploadDataAsync(ByVal UID As System.Guid, ByVal Data() As Byte)
            Me.UploadDataAsync(UID, Data, Nothing)
        End Sub
        
        ''' <summary>
        ''' Data is not copied before serialization, so the buffer must stay unchanged until the
        ''' completion callback runs.
        ''' </summary>
        Public Overloads Sub UploadDataAsync(ByVal UID As System.Guid, ByVal Data() As Byte, ByVal userState As Object)
            If (Me.UploadDataOperationCompleted Is Nothing) Then
                Me.UploadDataOperationCompleted = AddressOf Me.OnUploadDataOperationCompleted
            End If
            Me.InvokeAsync("UploadData", New Object() {UID, Data}, Me.UploadDataOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Only an error or a cancellation is reported. No acknowledgement data comes back from the
        ''' server for a chunk.
        ''' </summary>
        Private Sub OnUploadDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadDataCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/ConfirmUpload", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ConfirmUpload(ByRef U As UploadInfo)
            ' Like PrepareUpload, the caller's UploadInfo reference is replaced with the object
            ' deserialized from the server's response.
            Dim results() As Object = Me.Invoke("ConfirmUpload", New Object() {U})
            U = CType(results(0),UploadInfo)
        End Sub
        
        Public Overloads Sub ConfirmUploadAsync(ByVal U As UploadInfo)
            Me.ConfirmUploadAsync(U, Nothing)
        End Sub
        
        Public Overloads Sub ConfirmUploadAsync(ByVal U As UploadInfo, ByVal userState As Object)
            If (Me.ConfirmUploadOperationCompleted Is Nothing) Then
                Me.ConfirmUploadOperationCompleted = AddressOf Me.OnConfirmUploadOperationCompleted
            End If
            Me.InvokeAsync("ConfirmUpload", New Object() {U}, Me.ConfirmUploadOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The confirmed UploadInfo reaches handlers through ConfirmUploadCompletedEventArgs.
        ''' </summary>
        Private Sub OnConfirmUploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConfirmUploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConfirmUploadCompleted(Me, New ConfirmUploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/PostMessage", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PostMessage(ByVal M As MessageInfo)
            ' The message object is serialized as is and nothing is returned. Success means only
            ' that Invoke did not throw.
            Me.Invoke("PostMessage", New Object() {M})
        End Sub
        
        Public Overloads Sub PostMessageAsync(ByVal M As MessageInfo)
            Me.PostMessageAsync(M, Nothing)
        End Sub
        
        Public Overloads Sub PostMessageAsync(ByVal M As MessageInfo, ByVal userState As Object)
            If (Me.PostMessageOperationCompleted Is Nothing) Then
                Me.PostMessageOperationCompleted = AddressOf Me.OnPostMessageOperationCompleted
            End If
            Me.InvokeAsync("PostMessage", New Object() {M}, Me.PostMessageOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses the same completion pattern as the other operations that return nothing.
        ''' </summary>
        Private Sub OnPostMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.PostMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PostMessageCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/SaveContact", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SaveContact(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String)
            ' Sends the four contact fields under the SaveContact operation name. Nothing is
            ' returned.
            Me.Invoke("SaveContact", New Object() {Id, Name, Phone, Email})
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/SaveContact2", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SaveContact2(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String, ByVal ContactConsent As Boolean)
            ' A separate operation with a fifth, boolean argument. It has only this blocking form,
            ' so no asynchronous method sends ContactConsent.
            Me.Invoke("SaveContact2", New Object() {Id, Name, Phone, Email, ContactConsent})
        End Sub
        
        Public Overloads Sub SaveContactAsync(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String)
            Me.SaveContactAsync(Id, Name, Phone, Email, Nothing)
        End Sub
        
        ''' <summary>
        ''' This pair sends the four-argument SaveContact operation. Async callers cannot reach
        ''' SaveContact2.
        ''' </summary>
        Public Overloads Sub SaveContactAsync(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String, ByVal userState As Object)
            If (Me.SaveContactOperationCompleted Is Nothing) Then
                Me.SaveContactOperationCompleted = AddressOf Me.OnSaveContactOperationCompleted
            End If
            ' The OperationCompleted field and the event are named for SaveContact and are used
            ' only by this four-argument operation.
            Me.InvokeAsync("SaveContact", New Object() {Id, Name, Phone, Email}, Me.SaveContactOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Uses the same completion pattern as the other operations that return nothing.
        ''' </summary>
        Private Sub OnSaveContactOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveContactCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveContactCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending asynchronous call started with this exact userState. Calls started
        ''' through the overloads without userState pass Nothing, so they cannot be told apart here.
        ''' A cancelled call still completes through its callback with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a host named localhost, compared without regard to case, on a port
        ''' of 1024 or above. For example, a localhost URL on port 8080 gives True. A localhost URL
        ''' with no port gives False, because http defaults to port 80.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and the empty string count as not local, so they do not reach the Uri
            ' constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw, and the exception
            ' passes out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
