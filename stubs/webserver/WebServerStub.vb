' Stand-in for the vendor's web server (Config.WebServer): the xml/*.aspx pages, the files/
' downloads and Xml/ProjectService.asmx (SOAP 1.1), every answer computed from a data folder.
' The licence pages always refuse. Listens on 127.0.0.1 only.
' Usage: WebServerStub.exe port dataFolder
' The data folder holds:
'   sites.xml      <Sites><Site SiteID=".." .../></Sites>: the data sources (all attributes are passed on)
'   projects.xml   <Projects LastCheckID><Application ApplicationCode ApplicationName><Version ApplicationVersion
'                  LatestBeta LatestFinal CanBuild>, in it Templates/Template, Scripts/Script, Files/File (FileNameUID,
'                  FileName, FileUID, Version, Actual, Beta/FinalFlag, Beta/FinalBuild, Enabled, CheckID/Owner/Date,
'                  one Rev per upload) and Databases/Database; Batch elements for batch uploads not yet confirmed
'   contacts.xml   the contacts sent; uploads/UID.part: uploads in progress
'   files/Templates|Scripts|Files/UID.zip, files/data/Db/Db_Site_Batch.zip (replication batches),
'   files/Custom/Site_NNNN.zip (a site's custom script); update/App/Ver/N/Templates|Files|Scripts/Db|Languages (builds)
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip
Imports <xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">

Module WebServerStub
    Const Ns As String = "http://dalroria.cz/"
    Const DateFmt As String = "yyyy-MM-dd HH:mm:ss"
    Private Data As String

    Sub Main(ByVal args() As String)
        Data = Path.GetFullPath(args(1))
        Dim L As New HttpListener
        L.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        L.Start()
        Console.WriteLine("Web server stand-in on 127.0.0.1:" & args(0) & ", data " & Data)
        Do
            Dim C As HttpListenerContext = L.GetContext()
            Dim Status As Integer = 200
            Dim Body() As Byte
            Try
                Body = Answer(C.Request, Status)
            Catch ex As Exception
                Status = 500
                Body = Text.Encoding.UTF8.GetBytes(ex.Message)
            End Try
            Console.WriteLine(C.Request.HttpMethod & " " & C.Request.Url.PathAndQuery & " " & Status)
            C.Response.StatusCode = Status
            C.Response.ContentType = IIf(C.Request.Url.AbsolutePath.ToLower.StartsWith("/files/"), "application/octet-stream", "text/xml; charset=utf-8")
            C.Response.ContentLength64 = Body.Length
            C.Response.OutputStream.Write(Body, 0, Body.Length)
            C.Response.Close()
        Loop
    End Sub

    Function Answer(ByVal R As HttpListenerRequest, ByRef Status As Integer) As Byte()
        Dim Q = R.QueryString
        Dim Page As String = R.Url.AbsolutePath.ToLower
        Select Case Page
            Case "/xml/install.aspx", "/xml/licenceid.aspx", "/xml/getsignedhash.aspx"
                Console.WriteLine("licence request refused: " & Page)
                Return Bytes(<Licence Err=<%= "The licence server refuses every request (" & Page.Substring(5) & ")" %>/>)
            Case "/xml/update.aspx"
                Return Bytes(Manifest(Q("App"), Q("Ver")))
            Case "/xml/datafiles.aspx"
                Return Bytes(<DataFiles Err="" Database=<%= Q("db") %> SiteID=<%= Q("id") %> Client="" Site="" ClientID="">
                                 <%= From B In Batches(Q("db")) Select <DataFile Site=<%= B(1) %> Batch=<%= B(2) %> Source=<%= Path.GetFileNameWithoutExtension(B(0)) %> Date=<%= File.GetLastWriteTime(B(0)).ToString(DateFmt) %>/> %>
                             </DataFiles>)
            Case "/xml/datasources.aspx"
                Dim Sites As String() = Batches(Q("db")).Select(Function(B) B(1)).ToArray
                Dim F As String = Find(Data, "sites.xml")
                Return Bytes(<DataSources Err="">
                                 <%= From S In If(File.Exists(F), XDocument.Load(F).Root.<Site>, Enumerable.Empty(Of XElement)) Where Sites.Contains(CStr(CInt(S.@SiteID))) Select <DataSource><%= S.Attributes %></DataSource> %>
                             </DataSources>)
            Case "/xml/filehistory.aspx"
                Dim E As XElement = ByAttr(State, "FileNameUID", Q("FileNameUID")).FirstOrDefault
                If E Is Nothing Then Return Bytes(<FileName Name=""/>)
                Return Bytes(<FileName Name=<%= E.@FileName %>><%= From V In E.<Rev>.Reverse Select <File><%= V.Attributes %></File> %></FileName>)
            Case "/xml/projectservice.asmx"
                Return Soap(R, Status)
        End Select
        Dim Target As String = Find(Data, Uri.UnescapeDataString(R.Url.AbsolutePath).Split("/"c))
        If Page.StartsWith("/files/") AndAlso File.Exists(Target) Then Return File.ReadAllBytes(Target)
        Status = 404
        Return {}
    End Function

    Function Bytes(ByVal X As XElement) As Byte()
        Return Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & X.ToString(SaveOptions.DisableFormatting))
    End Function

    ''' <summary>
    ''' Resolves Parts below Base ignoring case (the program asks for files/templates and
    ''' files/Data alike); a part that does not exist is kept as given.
    ''' </summary>
    Function Find(ByVal Base As String, ByVal ParamArray Parts() As String) As String
        For Each P As String In Parts
            If P = "" OrElse P = "." OrElse P = ".." Then Continue For
            Dim Hit As String = Nothing
            If Directory.Exists(Base) Then Hit = Directory.GetFileSystemEntries(Base).FirstOrDefault(Function(X) String.Equals(Path.GetFileName(X), P, StringComparison.OrdinalIgnoreCase))
            Base = If(Hit, Path.Combine(Base, P))
        Next
        Return Base
    End Function

#Region " Update manifest "
    ''' <summary>
    ''' The newest build folder update/App/Ver/N: its Templates, Files, Scripts/DatabaseName and
    ''' Languages files, each zipped once into files/ under a UID taken from its path and content.
    ''' </summary>
    Function Manifest(ByVal App As String, ByVal Ver As String) As XElement
        Dim Dir As String = Find(Data, "update", App, Ver)
        Dim Builds As String() = {}
        If Directory.Exists(Dir) Then Builds = Directory.GetDirectories(Dir).Where(Function(D) IsNumeric(Path.GetFileName(D))).OrderBy(Function(D) CInt(Path.GetFileName(D))).ToArray
        If Builds.Length = 0 Then Return <Build Err=<%= "No update of " & App & " " & Ver & " is held" %>/>
        Dim B As String = Builds.Last
        Return <Build Err="" Version=<%= Ver & "." & Path.GetFileName(B) %>>
                   <Templates><%= From F In Listed(B, "Templates") Select <Template FileName=<%= Path.GetFileName(F(0)) %> FilePath=<%= F(1) %> FileUID=<%= Publish("templates", F(0)) %>/> %></Templates>
                   <Files><%= From F In Listed(B, "Files") Select <File FileName=<%= Path.GetFileName(F(0)) %> FilePath=<%= F(1) %> FileUID=<%= Publish("files", F(0)) %>/> %></Files>
                   <Scripts><%= From F In Listed(B, "Scripts") Select <Script DatabaseName=<%= F(1) %> ScriptName=<%= Path.GetFileNameWithoutExtension(F(0)) %> FileUID=<%= Publish("scripts", F(0)) %>/> %></Scripts>
                   <Languages><%= From F In Listed(B, "Languages") Select <Language AppCode=<%= App %> LngCode=<%= Path.GetFileNameWithoutExtension(F(0)) %> FileUID=<%= Publish("files", F(0)) %>/> %></Languages>
               </Build>
    End Function

    ''' <summary>Files below Build\Part in ordinal path order, each with its folder relative to Part.</summary>
    Function Listed(ByVal Build As String, ByVal Part As String) As IEnumerable(Of String())
        Dim Root As String = Find(Build, Part)
        If Not Directory.Exists(Root) Then Return {}
        Return From F In Directory.GetFiles(Root, "*", SearchOption.AllDirectories) Order By F Select {F, Path.GetDirectoryName(F).Substring(Root.Length).Trim(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, "\"c)}
    End Function

    Function Publish(ByVal Folder As String, ByVal F As String) As String
        Dim Content() As Byte = File.ReadAllBytes(F)
        Dim Uid As String = New Guid(System.Security.Cryptography.MD5.Create.ComputeHash(Text.Encoding.UTF8.GetBytes(F.Substring(Data.Length)).Concat(Content).ToArray)).ToString
        Dim Zip As String = Find(Data, "files", Folder, Uid & ".zip")
        If Not File.Exists(Zip) Then
            Directory.CreateDirectory(Path.GetDirectoryName(Zip))
            Using S As New ZipOutputStream(File.Create(Zip))
                S.PutNextEntry(New ZipEntry(Path.GetFileName(F)) With {.DateTime = File.GetLastWriteTime(F)})
                S.Write(Content, 0, Content.Length)
            End Using
        End If
        Return Uid
    End Function
#End Region

    ''' <summary>files/data/Db/*_Site_Batch.zip as {path, site, batch}, by site and batch.</summary>
    Function Batches(ByVal Db As String) As IEnumerable(Of String())
        Dim Dir As String = Find(Data, "files", "data", Db)
        If Db = "" OrElse Not Directory.Exists(Dir) Then Return {}
        Return From F In Directory.GetFiles(Dir, "*.zip") Let P = Path.GetFileNameWithoutExtension(F).Split("_"c)
               Where P.Length > 2 AndAlso IsNumeric(P(P.Length - 2)) AndAlso IsNumeric(P(P.Length - 1))
               Order By CInt(P(P.Length - 2)), CInt(P(P.Length - 1)) Select {F, CStr(CInt(P(P.Length - 2))), CStr(CInt(P(P.Length - 1)))}
    End Function

#Region " Project service "
    Function State() As XDocument
        Dim F As String = Path.Combine(Data, "projects.xml")
        Return If(File.Exists(F), XDocument.Load(F), New XDocument(<Projects/>))
    End Function

    Function ByAttr(ByVal St As XDocument, ByVal Name As String, ByVal Value As String) As IEnumerable(Of XElement)
        Return St.Root.Descendants.Where(Function(E) String.Equals(E.Attribute(Name)?.Value, Value, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The child value of a request element, whatever its namespace.</summary>
    Function V(ByVal E As XElement, ByVal Name As String) As String
        Return E.Elements.FirstOrDefault(Function(X) X.Name.LocalName = Name)?.Value
    End Function

    Sub SetV(ByVal E As XElement, ByVal Name As String, ByVal Value As Object)
        Dim C As XElement = E.Elements.FirstOrDefault(Function(X) X.Name.LocalName = Name)
        If C Is Nothing Then E.Add(New XElement(If(E.Elements.FirstOrDefault()?.Name.Namespace, XNamespace.None) + Name, Value)) Else C.Value = Value
    End Sub

    Function Project(ByVal St As XDocument, ByVal E As XElement) As XElement
        Dim P As XElement = St.Root.<Application>.Where(Function(A) A.@ApplicationCode = V(E, "ApplicationCode")).<Version>.FirstOrDefault(Function(X) X.@ApplicationVersion = V(E, "ApplicationVersion"))
        If P Is Nothing Then Throw New Exception("No project " & V(E, "ApplicationCode") & " " & V(E, "ApplicationVersion"))
        Return P
    End Function

    Function Section(ByVal P As XElement, ByVal Name As String) As XElement
        If P.Element(Name) Is Nothing Then P.Add(New XElement(Name))
        Return P.Element(Name)
    End Function

    Function Entries(ByVal P As XElement) As IEnumerable(Of XElement)
        Return P.Elements.Where(Function(S) S.Name <> "Databases").Elements.Where(Function(E) E.@Enabled <> "0")
    End Function

    ''' <summary>Operation 1/3 sets/clears the beta flag, 2/4 the final flag.</summary>
    Sub Flag(ByVal E As XElement, ByVal Operation As Integer, ByVal Value As String)
        E.SetAttributeValue(If(Operation Mod 2 = 1, "BetaFlag", "FinalFlag"), If(Operation > 2, "0", If(Value, "0")))
    End Sub

    Function Part(ByVal Uid As String) As String
        Directory.CreateDirectory(Path.Combine(Data, "uploads"))
        Return Path.Combine(Data, "uploads", Uid & ".part")
    End Function

    Function Soap(ByVal R As HttpListenerRequest, ByRef Status As Integer) As Byte()
        Dim Req As XElement = XElement.Load(R.InputStream).Elements.First(Function(X) X.Name.LocalName = "Body").Elements.First
        Dim Login As String = ""
        Dim Auth As String = R.Headers("Authorization")
        If Auth IsNot Nothing AndAlso Auth.StartsWith("Basic ") Then Login = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Auth.Substring(6))).Split(":"c)(0)
        Dim Body As XElement
        Try
            Body = Operation(Req, Login)
        Catch ex As Exception
            Status = 500
            Body = <soap:Fault><faultcode>soap:Server</faultcode><faultstring><%= ex.Message %></faultstring></soap:Fault>
        End Try
        Return Bytes(<soap:Envelope><soap:Body><%= Body %></soap:Body></soap:Envelope>)
    End Function

    ''' <summary>
    ''' One SOAP operation on projects.xml. A function answers OpResult; a ByRef parameter is sent
    ''' back as it came with the values the program reads changed.
    ''' </summary>
    Function Operation(ByVal C As XElement, ByVal Login As String) As XElement
        Dim Op As String = C.Name.LocalName
        Dim St As XDocument = State()
        Dim Result As XElement = Nothing
        Dim Arg As XElement = C.Elements.FirstOrDefault
        Dim Echo As XElement = If(Op.StartsWith("New") OrElse Op.EndsWith("Upload"), Arg, Nothing)
        Select Case Op
            Case "GetProjects"
                Result = <Projects><%= From A In St.Root.<Application> Select <Application><%= A.Attributes %><%= From P In A.<Version> Select <Version LatestBeta=<%= Val(P.@LatestBeta) %> LatestFinal=<%= Val(P.@LatestFinal) %>><%= P.Attributes.Where(Function(X) Not X.Name.LocalName.StartsWith("Latest")) %></Version> %></Application> %></Projects>
            Case "GetFiles"
                Dim P As XElement = Project(St, C)
                Result = New XElement("Project", From S In {"Templates", "Scripts", "Files", "Databases"} Select New XElement(S, From E In P.Elements(S).Elements Select New XElement(E.Name, E.Attributes)))
            Case "CheckFiles", "UnCheckFiles", "RemoveFiles", "FlagFiles"
                For Each Uid As XElement In Arg.Elements
                    For Each E As XElement In ByAttr(St, "FileUID", Uid.Value)
                        Select Case Op
                            Case "CheckFiles"
                                If E.@CheckOwner IsNot Nothing AndAlso LCase(E.@CheckOwner) <> LCase(Login) Then Throw New Exception(E.@FileName & " is checked out by " & E.@CheckOwner)
                                St.Root.@LastCheckID = Val(St.Root.@LastCheckID) + 1
                                E.@CheckID = St.Root.@LastCheckID
                                E.@CheckOwner = Login
                                E.@CheckDate = Now.ToString(DateFmt)
                            Case "UnCheckFiles"
                                E.@CheckID = Nothing
                                E.@CheckOwner = Nothing
                                E.@CheckDate = Nothing
                            Case "RemoveFiles"
                                E.@Enabled = "0"
                            Case Else
                                Flag(E, CInt(V(C, "Operation")), E.@Actual)
                        End Select
                    Next
                Next
            Case "ChangeFlags"
                Dim P As Integer = CInt(V(C, "Parameter"))
                For Each E As XElement In Entries(Project(St, C))
                    Flag(E, CInt(V(C, "Command")), If(P = 3, E.@BetaBuild, If(P = 4, E.@FinalBuild, If(P >= 10, E.<Rev>.LastOrDefault(Function(X) X.@Builds.Split(" "c).Contains(CStr(P - 10)))?.@Build, E.@Actual))))
                Next
            Case "CreateBuild"
                Dim P As XElement = Project(St, C)
                Dim Kind As String = IIf(V(C, "IsBeta") = "true", "Beta", "Final")
                Dim N As Integer = Math.Max(Val(P.@LatestBeta), Val(P.@LatestFinal)) + 1
                P.SetAttributeValue("Latest" & Kind, N)
                For Each E As XElement In Entries(P)
                    For Each X As XElement In E.<Rev>.Where(Function(Y) Y.@Build = E.Attribute(Kind & "Flag")?.Value)
                        E.SetAttributeValue(Kind & "Build", X.@Build)
                        X.SetAttributeValue("Is" & Kind, "1")
                        X.@Builds = Trim(X.@Builds & " " & N)
                    Next
                Next
            Case "NewTemplates", "NewScripts", "NewFiles"
                For Each I As XElement In Echo.Elements
                    Dim E As XElement
                    Dim FileName As String = V(I, "FileName")
                    Select Case Op
                        Case "NewTemplates"
                            FileName = V(I, "TemplateCode") & "." & V(I, "Description")
                            SetV(I, "FileName", FileName)
                            E = <Template TemplateCode=<%= V(I, "TemplateCode") %> FilePath=<%= V(I, "Folder") %>/>
                        Case "NewScripts"
                            Dim Db As String = V(I, "DatabaseName")
                            FileName = V(I, "ScriptName") & ".sql"
                            E = <Script DatabaseName=<%= Db %> Folder=<%= V(I, "Folder") %> ScriptName=<%= V(I, "ScriptName") %> FilePath=<%= Db & IIf(V(I, "Folder") = "", "", "\" & V(I, "Folder")) %>/>
                            Dim Dbs As XElement = Section(Project(St, I), "Databases")
                            If Not Dbs.<Database>.Any(Function(X) X.@DatabaseName = Db) Then Dbs.Add(<Database DatabaseName=<%= Db %>/>)
                        Case Else
                            If V(I, "StorageName").StartsWith("DATA_") Then
                                St.Root.Add(<Batch FileNameUID=<%= V(I, "FileNameUID") %> Database=<%= V(I, "StorageName").Substring(5) %>/>)
                                Continue For
                            End If
                            E = <File FilePath=<%= V(I, "FilePath") %> StorageName=<%= V(I, "StorageName") %>/>
                    End Select
                    E.Add(New XAttribute("FileNameUID", V(I, "FileNameUID")), New XAttribute("FileName", FileName), New XAttribute("Description", If(V(I, "Description"), "")), New XAttribute("FileUID", ""), New XAttribute("Version", "0"),
                          New XAttribute("Actual", "0"), New XAttribute("BetaFlag", "0"), New XAttribute("FinalFlag", "0"), New XAttribute("BetaBuild", "0"), New XAttribute("FinalBuild", "0"), New XAttribute("Enabled", "1"))
                    Section(Project(St, I), Op.Substring(3)).Add(E)
                Next
            Case "PrepareUpload"
                ' The same file (name and content) gets the same UID, so the answer says how much of it is held.
                Dim Uid As String = New Guid(System.Security.Cryptography.MD5.Create.ComputeHash(Text.Encoding.UTF8.GetBytes(V(Echo, "FileNameUID") & V(Echo, "FileMD5")))).ToString
                SetV(Echo, "FileUID", Uid)
                If Not File.Exists(Part(Uid)) Then File.WriteAllBytes(Part(Uid), {})
                SetV(Echo, "UploadSize", New FileInfo(Part(Uid)).Length)
            Case "UploadData"
                Dim B() As Byte = Convert.FromBase64String(V(C, "Data"))
                Using S As New FileStream(Part(V(C, "UID")), FileMode.Append)
                    S.Write(B, 0, B.Length)
                End Using
            Case "ConfirmUpload"
                Dim Uid As String = V(Echo, "FileUID")
                Dim E As XElement = ByAttr(St, "FileNameUID", V(Echo, "FileNameUID")).First
                Dim Target As String
                If E.Name = "Batch" Then
                    Target = Find(Data, "files", "data", E.@Database, V(Echo, "FileName"))
                    E.Remove()
                Else
                    Target = Find(Data, "files", E.Name.LocalName & "s", Uid & ".zip")
                    Dim N As Integer = Val(E.@Actual) + 1
                    E.Add(<Rev Build=<%= N %> UID=<%= Uid %> Date=<%= Now.ToString(DateFmt) %> User=<%= Login %> Description=<%= If(V(Echo, "Description"), "") %> IsBeta="0" IsFinal="0" Builds=""/>)
                    E.@FileUID = Uid
                    E.@Actual = N
                    E.@Version = N
                    E.@FileDate = Date.Parse(V(Echo, "FileDate")).ToString(DateFmt)
                    E.@UploadDate = Now.ToString(DateFmt)
                    E.@CheckID = Nothing
                    E.@CheckOwner = Nothing
                    E.@CheckDate = Nothing
                End If
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                File.Copy(Part(Uid), Target, True)
                File.Delete(Part(Uid))
                SetV(Echo, "Uploaded", IIf(New FileInfo(Target).Length = CLng(V(Echo, "FileSize")), "true", "false"))
            Case "SaveContact2"
                Dim F As String = Path.Combine(Data, "contacts.xml")
                Dim Doc As XDocument = If(File.Exists(F), XDocument.Load(F), New XDocument(<Contacts/>))
                Doc.Root.Elements.Where(Function(X) X.@Id = V(C, "Id")).Remove()
                Doc.Root.Add(<Contact Id=<%= V(C, "Id") %> Name=<%= V(C, "Name") %> Phone=<%= V(C, "Phone") %> Email=<%= V(C, "Email") %> ContactConsent=<%= V(C, "ContactConsent") %> Date=<%= Now.ToString(DateFmt) %>/>)
                Doc.Save(F)
            Case Else
                Throw New Exception("Unknown operation " & Op)
        End Select
        If Not Op.StartsWith("Get") Then St.Save(Path.Combine(Data, "projects.xml"))
        Return New XElement(XName.Get(Op & "Response", Ns), If(Result Is Nothing, Nothing, New XElement(XName.Get(Op & "Result", Ns), Result)), Echo)
    End Function
#End Region

End Module
