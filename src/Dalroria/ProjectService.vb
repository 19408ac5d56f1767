' Wraps a remote SOAP service for project, file, build, upload, message and contact operations in
' a SoapHttpClientProtocol subclass, with one server operation per group of members. Each
' operation has a blocking method and a pair of Async overloads. The blocking method passes its
' arguments, in order, to the base class Invoke and casts the returned object array. The Async
' overloads hand the same argument array to InvokeAsync along with a completion callback that is
' created once and cached. That callback unpacks the base class's InvokeCompletedEventArgs and
' raises the matching Completed event. The shadowed Url and UseDefaultCredentials properties share
' one flag, so credentials switched on for a localhost endpoint are switched off again when the
' endpoint moves elsewhere, unless the caller set them.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Dalroria
    
    ''' <summary>
    ''' The binding attribute names the SOAP binding and namespace that the SoapDocumentMethod
    ''' actions below belong to. Those actions and namespaces must match the service description
    ''' exactly, or the server will not route the requests. DebuggerStepThrough makes the debugger
    ''' step over every member here, so a breakpoint is needed to stop inside one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ProjectServiceSoap", [Namespace]:="http://dalroria.cz/")>  _
    Public Class ProjectService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for CheckIdentityAsync. It stays Nothing until the first async call
        ''' and is then reused by every later one. Each field below plays the same role for the
        ''' operation in its name.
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
        
        ''' <summary>
        ''' Callback for UploadDataAsync. Like the others, it is allocated only if that operation is
        ''' ever started asynchronously, so a client that uses only blocking calls never creates it.
        ''' </summary>
        Private UploadDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ConfirmUploadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PostMessageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveContactOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was set by the caller (True) or switched on
        ''' automatically for a localhost endpoint (False). The Url setter reads it to decide
        ''' whether it may undo that automatic choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowed Url property below, not directly to the base, so the
            ' credential check there also runs during construction.
            Me.Url = "http://manager.dalroria.example/xml/projectservice.asmx"
            ' The built-in endpoint is tested with the same localhost rule. A localhost endpoint
            ' on port 1024 or above gets the default credentials of the current security context.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Setting through the shadowed property marks the flag True. The next line must
                ' therefore come after it, to record that this choice was automatic. Swapping the
                ' two lines would leave the flag True, and the Url setter would then never clear
                ' these credentials.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' The built-in endpoint is not on localhost, so this branch runs by default and
                ' marks the credential setting as decided. From then on, changing Url never alters
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than overrides the base Url. The credential check therefore runs only
        ''' when the property is set through a reference typed as ProjectService; code holding this
        ''' object as SoapHttpClientProtocol sets the base property directly and skips the check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears default credentials only when all three conditions hold: the old endpoint
                ' is localhost, the credentials were switched on automatically, and the new
                ' endpoint is not localhost. Example: constructing with localhost on port 8080
                ' leaves UseDefaultCredentials True and the flag False. Setting Url to a remote
                ' host then turns the credentials off, while moving to localhost on port 9000
                ' keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False. Going through the
                    ' shadowed setter would wrongly mark the credentials as chosen by the caller.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The previous endpoint must be tested before this assignment, because the check
                ' compares the old value with the new one.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed like Url, with the same caveat: only assignments made through this type update
        ''' the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any caller assignment, True or False, counts as explicit and stops the Url
                ' setter from changing the value later.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event CheckIdentityCompleted As CheckIdentityCompletedEventHandler
        
        '''<remarks/>
        Public Event GetProjectsCompleted As GetProjectsCompletedEventHandler
        
        '''<remarks/>
        Public Event GetFilesCompleted As GetFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event CheckFilesCompleted As CheckFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event UnCheckFilesCompleted As UnCheckFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event RemoveFilesCompleted As RemoveFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event FlagFilesCompleted As FlagFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event CreateBuildCompleted As CreateBuildCompletedEventHandler
        
        '''<remarks/>
        Public Event ChangeFlagsCompleted As ChangeFlagsCompletedEventHandler
        
        '''<remarks/>
        Public Event NewTemplatesCompleted As NewTemplatesCompletedEventHandler
        
        '''<remarks/>
        Public Event NewScriptsCompleted As NewScriptsCompletedEventHandler
        
        '''<remarks/>
        Public Event NewFilesCompleted As NewFilesCompletedEventHandler
        
        '''<remarks/>
        Public Event PrepareUploadCompleted As PrepareUploadCompletedEventHandler
        
        '''<remarks/>
        Public Event UploadDataCompleted As UploadDataCompletedEventHandler
        
        '''<remarks/>
        Public Event ConfirmUploadCompleted As ConfirmUploadCompletedEventHandler
        
        '''<remarks/>
        Public Event PostMessageCompleted As PostMessageCompletedEventHandler
        
        '''<remarks/>
        Public Event SaveContactCompleted As SaveContactCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CheckIdentity", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckIdentity() As Boolean
            ' An empty argument array, because the operation takes no parameters. Invoke
            ' serializes the arguments, sends the request with the SOAP action from the attribute,
            ' and returns an array with the return value first, followed by any ByRef values.
            Dim results() As Object = Me.Invoke("CheckIdentity", New Object(-1) {})
            ' A SOAP fault or HTTP failure is thrown from Invoke, so this cast runs only when a
            ' response came back. Element 0 holds the deserialized Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CheckIdentityAsync()
            ' Passes Nothing as userState, so the Completed event reports UserState as Nothing for
            ' calls started through this overload.
            Me.CheckIdentityAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckIdentityAsync(ByVal userState As Object)
            ' Creates the delegate once per instance; later async calls reuse the same one.
            If (Me.CheckIdentityOperationCompleted Is Nothing) Then
                Me.CheckIdentityOperationCompleted = AddressOf Me.OnCheckIdentityOperationCompleted
            End If
            ' InvokeAsync returns at once while the request runs in the background. The callback
            ' is posted through the synchronization context that is current when the call starts,
            ' so in a UI application the Completed event is raised on the thread that started the
            ' call.
            Me.InvokeAsync("CheckIdentity", New Object(-1) {}, Me.CheckIdentityOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs typed as Object, because
        ''' SendOrPostCallback takes a single Object argument.
        ''' </summary>
        Private Sub OnCheckIdentityOperationCompleted(ByVal arg As Object)
            ' CheckIdentityCompletedEvent is the hidden backing field Visual Basic creates for the
            ' event. Testing it skips building event arguments when no handler is attached; in
            ' that case the outcome, including any error, is not reported anywhere.
            If (Not (Me.CheckIdentityCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are forwarded unchanged. The event args
                ' receive the whole Results array, whose element 0 holds the Boolean when the call
                ' succeeded.
                RaiseEvent CheckIdentityCompleted(Me, New CheckIdentityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/GetProjects", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProjects() As System.Xml.XmlNode
            ' The response content is returned as a raw XmlNode rather than a typed object.
            ' Callers must navigate it with XML APIs, and a change in its shape on the server is
            ' not detected here.
            Dim results() As Object = Me.Invoke("GetProjects", New Object(-1) {})
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetProjectsAsync()
            ' Same pattern as CheckIdentityAsync: no token, so the event reports UserState as
            ' Nothing.
            Me.GetProjectsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetProjectsAsync(ByVal userState As Object)
            If (Me.GetProjectsOperationCompleted Is Nothing) Then
                Me.GetProjectsOperationCompleted = AddressOf Me.OnGetProjectsOperationCompleted
            End If
            ' The argument array is empty here as well; only the action name and callback differ
            ' from CheckIdentity.
            Me.InvokeAsync("GetProjects", New Object(-1) {}, Me.GetProjectsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetProjectsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProjectsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The XmlNode result reaches the handler inside the Results array at index 0.
                RaiseEvent GetProjectsCompleted(Me, New GetProjectsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/GetFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFiles(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer) As System.Xml.XmlNode
            ' Arguments go in the same order as the method's parameters. In the wrapped literal
            ' style, each becomes a child element named after its parameter, so renaming a
            ' parameter or reordering this array changes the message the server receives. Build is
            ' sent as an xsd int.
            Dim results() As Object = Me.Invoke("GetFiles", New Object() {ApplicationCode, ApplicationVersion, Build})
            Return CType(results(0),System.Xml.XmlNode)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetFilesAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer)
            ' Forwards to the four-argument overload with Nothing as the token.
            Me.GetFilesAsync(ApplicationCode, ApplicationVersion, Build, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetFilesAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Build As Integer, ByVal userState As Object)
            If (Me.GetFilesOperationCompleted Is Nothing) Then
                Me.GetFilesOperationCompleted = AddressOf Me.OnGetFilesOperationCompleted
            End If
            ' Uses the same argument order as the blocking GetFiles, so both forms send identical
            ' requests.
            Me.InvokeAsync("GetFiles", New Object() {ApplicationCode, ApplicationVersion, Build}, Me.GetFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' As with GetProjects, the returned XmlNode is carried in Results at index 0.
                RaiseEvent GetFilesCompleted(Me, New GetFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CheckFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub CheckFiles(ByVal FileUIDs() As String)
            ' No return value, so the result array from Invoke is discarded. Returning without an
            ' exception is the only sign of success.
            Me.Invoke("CheckFiles", New Object() {FileUIDs})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckFilesAsync(ByVal FileUIDs() As String)
            ' Forwards with Nothing as userState.
            Me.CheckFilesAsync(FileUIDs, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.CheckFilesOperationCompleted Is Nothing) Then
                Me.CheckFilesOperationCompleted = AddressOf Me.OnCheckFilesOperationCompleted
            End If
            ' The string array is wrapped as the single element of the argument array, so it is
            ' serialized as one parameter containing repeated string elements.
            Me.InvokeAsync("CheckFiles", New Object() {FileUIDs}, Me.CheckFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Operations without a return value raise the plain AsyncCompletedEventArgs, which
                ' carries only the error, the cancellation flag and the user state, not a result.
                RaiseEvent CheckFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/UnCheckFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UnCheckFiles(ByVal FileUIDs() As String)
            ' Same shape as CheckFiles: one string array parameter and no result.
            Me.Invoke("UnCheckFiles", New Object() {FileUIDs})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UnCheckFilesAsync(ByVal FileUIDs() As String)
            Me.UnCheckFilesAsync(FileUIDs, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UnCheckFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.UnCheckFilesOperationCompleted Is Nothing) Then
                Me.UnCheckFilesOperationCompleted = AddressOf Me.OnUnCheckFilesOperationCompleted
            End If
            ' Shares the argument layout of the blocking UnCheckFiles.
            Me.InvokeAsync("UnCheckFiles", New Object() {FileUIDs}, Me.UnCheckFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnUnCheckFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.UnCheckFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward, so only the completion status reaches the handler.
                RaiseEvent UnCheckFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/RemoveFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub RemoveFiles(ByVal FileUIDs() As String)
            ' Same shape as CheckFiles and UnCheckFiles, but sent under its own SOAP action.
            Me.Invoke("RemoveFiles", New Object() {FileUIDs})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RemoveFilesAsync(ByVal FileUIDs() As String)
            Me.RemoveFilesAsync(FileUIDs, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RemoveFilesAsync(ByVal FileUIDs() As String, ByVal userState As Object)
            If (Me.RemoveFilesOperationCompleted Is Nothing) Then
                Me.RemoveFilesOperationCompleted = AddressOf Me.OnRemoveFilesOperationCompleted
            End If
            ' The file identifiers are passed unchanged in a one-element argument array.
            Me.InvokeAsync("RemoveFiles", New Object() {FileUIDs}, Me.RemoveFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnRemoveFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.RemoveFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' As with the other operations without a result, only error, cancellation and user
                ' state are reported.
                RaiseEvent RemoveFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/FlagFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FlagFiles(ByVal FileUIDs() As String, ByVal Operation As Integer)
            ' Operation is an Integer passed through unchanged; this class gives its values no
            ' meaning.
            Me.Invoke("FlagFiles", New Object() {FileUIDs, Operation})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub FlagFilesAsync(ByVal FileUIDs() As String, ByVal Operation As Integer)
            Me.FlagFilesAsync(FileUIDs, Operation, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub FlagFilesAsync(ByVal FileUIDs() As String, ByVal Operation As Integer, ByVal userState As Object)
            If (Me.FlagFilesOperationCompleted Is Nothing) Then
                Me.FlagFilesOperationCompleted = AddressOf Me.OnFlagFilesOperationCompleted
            End If
            ' The identifiers come first and Operation second, matching the parameter order of
            ' FlagFiles.
            Me.InvokeAsync("FlagFiles", New Object() {FileUIDs, Operation}, Me.FlagFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnFlagFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.FlagFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward.
                RaiseEvent FlagFilesCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/CreateBuild", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub CreateBuild(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean)
            ' IsBeta is sent as an xsd boolean after the two strings. The operation returns
            ' nothing, so completing without an exception means the server accepted the request.
            Me.Invoke("CreateBuild", New Object() {ApplicationCode, ApplicationVersion, IsBeta})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateBuildAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean)
            Me.CreateBuildAsync(ApplicationCode, ApplicationVersion, IsBeta, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateBuildAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal IsBeta As Boolean, ByVal userState As Object)
            If (Me.CreateBuildOperationCompleted Is Nothing) Then
                Me.CreateBuildOperationCompleted = AddressOf Me.OnCreateBuildOperationCompleted
            End If
            ' Same three-element argument order as the blocking CreateBuild.
            Me.InvokeAsync("CreateBuild", New Object() {ApplicationCode, ApplicationVersion, IsBeta}, Me.CreateBuildOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateBuildOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateBuildCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward.
                RaiseEvent CreateBuildCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/ChangeFlags", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ChangeFlags(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer)
            ' Command and Parameter are plain integers forwarded in this order after the two
            ' strings. Their meaning is defined only by the server.
            Me.Invoke("ChangeFlags", New Object() {ApplicationCode, ApplicationVersion, Command, Parameter})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ChangeFlagsAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer)
            Me.ChangeFlagsAsync(ApplicationCode, ApplicationVersion, Command, Parameter, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ChangeFlagsAsync(ByVal ApplicationCode As String, ByVal ApplicationVersion As String, ByVal Command As Integer, ByVal Parameter As Integer, ByVal userState As Object)
            If (Me.ChangeFlagsOperationCompleted Is Nothing) Then
                Me.ChangeFlagsOperationCompleted = AddressOf Me.OnChangeFlagsOperationCompleted
            End If
            ' Four-element argument array in the same order as the blocking method.
            Me.InvokeAsync("ChangeFlags", New Object() {ApplicationCode, ApplicationVersion, Command, Parameter}, Me.ChangeFlagsOperationCompleted, userState)
        End Sub
        
        Private Sub OnChangeFlagsOperationCompleted(ByVal arg As Object)
            If (Not (Me.ChangeFlagsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward.
                RaiseEvent ChangeFlagsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewTemplates", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewTemplates(ByRef Templates() As TemplateInfo)
            ' The array is sent as the only argument. Because the parameter is ByRef, the wrapped
            ' style also expects it back in the response, where Invoke places it at element 0.
            Dim results() As Object = Me.Invoke("NewTemplates", New Object() {Templates})
            ' Replaces the caller's variable with the array the server returned. The caller then
            ' holds a new array, not the one it sent, so references kept to the original do not
            ' see any server changes.
            Templates = CType(results(0),TemplateInfo())
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewTemplatesAsync(ByVal Templates() As TemplateInfo)
            ' The async form takes the array ByVal, so the caller's variable is never updated. The
            ' returned array arrives only through the event args built from Results.
            Me.NewTemplatesAsync(Templates, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewTemplatesAsync(ByVal Templates() As TemplateInfo, ByVal userState As Object)
            If (Me.NewTemplatesOperationCompleted Is Nothing) Then
                Me.NewTemplatesOperationCompleted = AddressOf Me.OnNewTemplatesOperationCompleted
            End If
            Me.InvokeAsync("NewTemplates", New Object() {Templates}, Me.NewTemplatesOperationCompleted, userState)
        End Sub
        
        Private Sub OnNewTemplatesOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewTemplatesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' For ByRef operations, Results holds the updated value at index 0, which the
                ' event args expose to the handler.
                RaiseEvent NewTemplatesCompleted(Me, New NewTemplatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewScripts", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewScripts(ByRef Scripts() As ScriptInfo)
            ' Same ByRef round trip as NewTemplates, applied to an array of ScriptInfo.
            Dim results() As Object = Me.Invoke("NewScripts", New Object() {Scripts})
            ' The caller's variable now refers to the array deserialized from the response.
            Scripts = CType(results(0),ScriptInfo())
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewScriptsAsync(ByVal Scripts() As ScriptInfo)
            Me.NewScriptsAsync(Scripts, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewScriptsAsync(ByVal Scripts() As ScriptInfo, ByVal userState As Object)
            If (Me.NewScriptsOperationCompleted Is Nothing) Then
                Me.NewScriptsOperationCompleted = AddressOf Me.OnNewScriptsOperationCompleted
            End If
            ' Sends the array ByVal; the server's version comes back only in the Completed event.
            Me.InvokeAsync("NewScripts", New Object() {Scripts}, Me.NewScriptsOperationCompleted, userState)
        End Sub
        
        Private Sub OnNewScriptsOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewScriptsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned ScriptInfo array travels in Results at index 0.
                RaiseEvent NewScriptsCompleted(Me, New NewScriptsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/NewFiles", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub NewFiles(ByRef Files() As FileInfo)
            ' Same ByRef round trip for an array of FileInfo.
            Dim results() As Object = Me.Invoke("NewFiles", New Object() {Files})
            ' Overwrites the caller's reference with the returned array.
            Files = CType(results(0),FileInfo())
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewFilesAsync(ByVal Files() As FileInfo)
            Me.NewFilesAsync(Files, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub NewFilesAsync(ByVal Files() As FileInfo, ByVal userState As Object)
            If (Me.NewFilesOperationCompleted Is Nothing) Then
                Me.NewFilesOperationCompleted = AddressOf Me.OnNewFilesOperationCompleted
            End If
            ' The returned FileInfo array is available only through NewFilesCompleted.
            Me.InvokeAsync("NewFiles", New Object() {Files}, Me.NewFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnNewFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.NewFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NewFilesCompleted(Me, New NewFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/PrepareUpload", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PrepareUpload(ByRef U As UploadInfo)
            ' A single UploadInfo is sent and expected back in the response.
            Dim results() As Object = Me.Invoke("PrepareUpload", New Object() {U})
            ' The caller's UploadInfo is replaced by the server's copy, so any values the server
            ' fills in are seen only through this returned object.
            U = CType(results(0),UploadInfo)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PrepareUploadAsync(ByVal U As UploadInfo)
            Me.PrepareUploadAsync(U, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PrepareUploadAsync(ByVal U As UploadInfo, ByVal userState As Object)
            If (Me.PrepareUploadOperationCompleted Is Nothing) Then
                Me.PrepareUploadOperationCompleted = AddressOf Me.OnPrepareUploadOperationCompleted
            End If
            ' The async form does not update the caller's UploadInfo; the server's copy arrives in
            ' PrepareUploadCompleted.
            Me.InvokeAsync("PrepareUpload", New Object() {U}, Me.PrepareUploadOperationCompleted, userState)
        End Sub
        
        Private Sub OnPrepareUploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.PrepareUploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned UploadInfo is at index 0 of Results.
                RaiseEvent PrepareUploadCompleted(Me, New PrepareUploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/UploadData", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub UploadData(ByVal UID As System.Guid, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte)
            ' Data is written as base64 text inside the XML because of the base64Binary data type
            ' on the parameter, so the payload grows by a third. For example, 300 bytes become 400
            ' characters. The whole array is held in memory and sent in one request.
            Me.Invoke("UploadData", New Object() {UID, Data})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UploadDataAsync(ByVal UID As System.Guid, ByVal Data() As Byte)
            Me.UploadDataAsync(UID, Data, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub UploadDataAsync(ByVal UID As System.Guid, ByVal Data() As Byte, ByVal userState As Object)
            If (Me.UploadDataOperationCompleted Is Nothing) Then
                Me.UploadDataOperationCompleted = AddressOf Me.OnUploadDataOperationCompleted
            End If
            ' The Guid and byte array are passed in the same order as the blocking method; the
            ' base64 encoding comes from the parameter attribute on UploadData.
            Me.InvokeAsync("UploadData", New Object() {UID, Data}, Me.UploadDataOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadDataOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadDataCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward; a Nothing Error means the server accepted the data.
                RaiseEvent UploadDataCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/ConfirmUpload", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ConfirmUpload(ByRef U As UploadInfo)
            ' Same ByRef round trip as PrepareUpload, under the ConfirmUpload action.
            Dim results() As Object = Me.Invoke("ConfirmUpload", New Object() {U})
            ' The caller's UploadInfo is replaced by the object the server returns.
            U = CType(results(0),UploadInfo)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConfirmUploadAsync(ByVal U As UploadInfo)
            Me.ConfirmUploadAsync(U, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ConfirmUploadAsync(ByVal U As UploadInfo, ByVal userState As Object)
            If (Me.ConfirmUploadOperationCompleted Is Nothing) Then
                Me.ConfirmUploadOperationCompleted = AddressOf Me.OnConfirmUploadOperationCompleted
            End If
            ' The updated UploadInfo reaches the caller only through ConfirmUploadCompleted.
            Me.InvokeAsync("ConfirmUpload", New Object() {U}, Me.ConfirmUploadOperationCompleted, userState)
        End Sub
        
        Private Sub OnConfirmUploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConfirmUploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The returned UploadInfo is at index 0 of Results.
                RaiseEvent ConfirmUploadCompleted(Me, New ConfirmUploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/PostMessage", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub PostMessage(ByVal M As MessageInfo)
            ' MessageInfo is serialized with XmlSerializer as a single element. No result comes
            ' back.
            Me.Invoke("PostMessage", New Object() {M})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PostMessageAsync(ByVal M As MessageInfo)
            Me.PostMessageAsync(M, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub PostMessageAsync(ByVal M As MessageInfo, ByVal userState As Object)
            If (Me.PostMessageOperationCompleted Is Nothing) Then
                Me.PostMessageOperationCompleted = AddressOf Me.OnPostMessageOperationCompleted
            End If
            ' The message object is passed as the only argument.
            Me.InvokeAsync("PostMessage", New Object() {M}, Me.PostMessageOperationCompleted, userState)
        End Sub
        
        Private Sub OnPostMessageOperationCompleted(ByVal arg As Object)
            If (Not (Me.PostMessageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward.
                RaiseEvent PostMessageCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://dalroria.cz/SaveContact", RequestNamespace:="http://dalroria.cz/", ResponseNamespace:="http://dalroria.cz/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SaveContact(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String)
            ' The four values are sent in the order Id, Name, Phone, Email, with Id as an xsd int.
            Me.Invoke("SaveContact", New Object() {Id, Name, Phone, Email})
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SaveContactAsync(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String)
            Me.SaveContactAsync(Id, Name, Phone, Email, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SaveContactAsync(ByVal Id As Integer, ByVal Name As String, ByVal Phone As String, ByVal Email As String, ByVal userState As Object)
            If (Me.SaveContactOperationCompleted Is Nothing) Then
                Me.SaveContactOperationCompleted = AddressOf Me.OnSaveContactOperationCompleted
            End If
            ' Same argument order as the blocking SaveContact.
            Me.InvokeAsync("SaveContact", New Object() {Id, Name, Phone, Email}, Me.SaveContactOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveContactOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveContactCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No result to forward.
                RaiseEvent SaveContactCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which finds the pending call by the userState object
            ' given to an Async overload. Calls started with Nothing as userState carry no
            ' distinct token to cancel by.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty string returns False before parsing, since the Uri constructor
            ' would throw on an empty value.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw UriFormatException.
            ' That exception escapes from the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
