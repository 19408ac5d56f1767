Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports ICSharpCode.SharpZipLib.Zip
Imports BridaTia.Config
Imports System.Runtime.ExceptionServices
Imports Microsoft.Web.Services3.Addressing


''' <summary>
''' Provides a log writer that appends or rewrites coloured lines in a RichTextBox, plus a module of
''' helpers used around it. The helpers truncate dates to a chosen accuracy, fetch zipped files over
''' HTTP or from a local folder and extract or decode them, run SQL scripts split on GO lines, and
''' strip diacritics. They also read user and motherboard identifiers, verify a DSA signature, wrap
''' text in HTML, map SQL compatibility levels to years and hash or read files. DownloadText and
''' DownloadReader share one temp file path. The reader returned by DownloadReader keeps that file
''' open, so it should be closed before another download reuses the path.
''' </summary>
Public Class LogWriter
   Implements ILogWriter

   ''' <summary>
   ''' Every later call writes into this box. Clear is not called here, so the tab stop is only set
   ''' after the first Clear.
   ''' </summary>
   Public Sub New(ByVal RT As RichTextBox)
      pRT = RT
   End Sub

   Private pRT As RichTextBox
   Private pDebug As Boolean

   ''' <summary>
   ''' Setting a single tab stop at 500 pixels after clearing makes tab-separated text line up in
   ''' one column.
   ''' </summary>
   Public Sub Clear() Implements ILogWriter.Clear
      pRT.Clear()
      pRT.SelectionTabs = New Integer() {500}
   End Sub

#Region " WriteLine "

   ''' <summary>
   ''' Raised before new line is added to output box. It can help to solve multi-thread problem wih proggress bar.
   ''' </summary>
   Public Event BeforeWriteLine()

   ''' <summary>
   ''' Raised after new line is added to output box. It can help to solve multi-thread problem wih proggress bar.
   ''' </summary>
   Public Event AfterWriteLine()

   ''' <summary>
   ''' Write line to output box.
   ''' </summary>
   ''' <param name="Text">Text of new line (or existing line when Position and Overwrite are defined).</param>
   ''' <param name="Style">Style of new line.</param>
   ''' <param name="Position">Position of new or existing line.</param>
   ''' <param name="Overwrite">Overwrite text of existing line.</param>
   ''' <returns>Retunrns positon (SelectionStart) which can be reused in next call to the WriteLine method.</returns>
   Public Function WriteLine(Optional ByVal Text As String = "", Optional ByVal Style As ILogWriter.LineStyle = ILogWriter.LineStyle.Description, Optional ByVal Position As Integer = -1, Optional ByVal Overwrite As Boolean = False, Optional ByVal FixedSizeFont As Boolean = False) As Integer Implements ILogWriter.WriteLine

      ' The event is raised before any font, selection or text change, so handlers see the box in
      ' its previous state.
      RaiseEvent BeforeWriteLine()

      With pRT

         ' The font is replaced on the whole control, not only on the new line. A new Font is
         ' created only when the family differs, which avoids allocating one on every call.
         If FixedSizeFont Then
            If .Font.FontFamily.Name <> "Consolas" Then .Font = New Font("Consolas", 9)
         Else
            If .Font.FontFamily.Name <> "Microsoft Sans Serif" Then
               .Font = New Font("Microsoft Sans Serif", 8.25)
            End If
         End If

         ' A Position of -1 appends at the end with a newline. A Position of -2 moves to the start
         ' of the last written line: for "A\nB\n", Lines has three entries, so index 1 is the
         ' start of "B". Any other value is used as a character index, and no newline is added.
         If Position = -1 Then
            .SelectionStart = .TextLength
            Text += vbLf
         ElseIf Position = -2 Then
            .SelectionStart = .GetFirstCharIndexFromLine(.Lines.Length - 2)
            Text += vbLf
         Else
            .SelectionStart = Position
         End If

         ' Overwrite only applies with an explicit position, and it selects everything from there
         ' to the end. With -2 and Overwrite, "B\n" is replaced by the new text plus a newline, so
         ' a progress line can be rewritten in place.
         If Position = -1 OrElse Overwrite = False Then
            .SelectionLength = 0
         Else
            .SelectionLength = .TextLength - .SelectionStart
         End If

         ' Colours are set on the selection, so they apply only to the inserted text. Styles not
         ' listed keep whatever selection colour is current.
         Select Case Style
            Case ILogWriter.LineStyle.Title
               .SelectionColor = Color.Green
               .SelectionFont = New Font(.Font.FontFamily, .Font.Size, FontStyle.Bold, .Font.Unit)
            Case ILogWriter.LineStyle.Message
               .SelectionColor = Color.Green
            Case ILogWriter.LineStyle.Description
               .SelectionColor = Color.Blue
            Case ILogWriter.LineStyle.Proggress
               .SelectionColor = Color.Gray
            Case ILogWriter.LineStyle.Err
               .SelectionColor = Color.Red
            Case Else
               ' Color is not changed
         End Select

         .SelectedText = Text
         .SelectionLength = 0
         .Focus()

         ' Scrolling is skipped for -2, so rewriting the last line does not move the view.
         If Position <> -2 Then .ScrollToCaret()

         .Refresh()

         RaiseEvent AfterWriteLine()
         ' The return value is the index of the last character (the trailing newline when
         ' appending), not the start of the written line. For "A\n" it is 1.
         Return .TextLength - 1

      End With

   End Function

#End Region

End Class

Friend Module Tools

   ''' <summary>
   ''' Uppercases only the first character and leaves the rest unchanged. Null or empty input is
   ''' returned as is.
   ''' </summary>
   Public Function FirstUpper(ByVal s As String) As String

      If String.IsNullOrEmpty(s) Then
         Return s
      ElseIf s.Length = 1 Then
         Return UCase(s)
      Else
         Return UCase(Left(s, 1)) & Mid(s, 2)
      End If

   End Function

#Region " Date "

   Enum DateAccuracy
      Second = 0
      Minute = 1
      Hour = 2
      Day = 3
   End Enum

   ''' <summary>
   ''' Fix on the OLE date drops the time of day, giving midnight. Each case then adds back the
   ''' units down to the requested accuracy. For example, 14:37:52 with Minute gives 14:37:00, and
   ''' Day keeps midnight.
   ''' </summary>
   Function FixDate(ByVal D As DateTime, ByVal Accuracy As DateAccuracy) As DateTime
      Dim Result As DateTime = DateTime.FromOADate(Fix(D.ToOADate))

      Select Case Accuracy
         Case DateAccuracy.Hour
            Result = Result.AddHours(D.Hour)

         Case DateAccuracy.Minute
            Result = Result.AddHours(D.Hour).AddMinutes(D.Minute)

         Case DateAccuracy.Second
            Result = Result.AddHours(D.Hour).AddMinutes(D.Minute).AddSeconds(D.Second)
      End Select

      Return Result

   End Function

#End Region

#Region " Download "

   ''' <summary>
   ''' The zip is staged in the temp folder under the target's file name, extracted into the
   ''' target's directory and then deleted. With useNewStorage, the remote folder is Dalroria plus
   ''' the upload year and month as "yyyy-MM", and Folder is ignored. Folder is also ignored for
   ''' local paths.
   ''' </summary>
   Sub DownloadFile(ByVal Path As String, ByVal Folder As String, ByVal File As String, ByVal Target As String, ByVal uploadDate As DateTime, ByVal useNewStorage As Boolean)

      Dim sourceFileName As String = System.IO.Path.GetTempPath & System.IO.Path.GetFileName(Target)
      Dim targetFolderName As String = System.IO.Path.GetDirectoryName(Target)

      ' A leftover file is removed first, because both the network download and File.Copy here
      ' fail when the destination already exists.
      If IO.File.Exists(sourceFileName) Then IO.File.Delete(sourceFileName)

      Dim sourceURL As String

      If Path.StartsWith("http://") Then
         If useNewStorage Then
            sourceURL = Path + "/Dalroria/" + uploadDate.ToString("yyyy'-'MM") + "/" + File
         Else
            sourceURL = Path & "/" & Folder & "/" & File
         End If
         My.Computer.Network.DownloadFile(sourceURL, sourceFileName)
      Else
         sourceURL = Path & "\" & File
         If IO.File.Exists(sourceURL) Then
            IO.File.Copy(sourceURL, sourceFileName)
         Else
            Throw New Exception("File " & sourceURL & " not exists")
         End If
      End If

      Directory.CreateDirectory(targetFolderName)

      Dim zip As New ICSharpCode.SharpZipLib.Zip.FastZip
      ' All entries are extracted, and existing files are always overwritten. No confirm delegate
      ' or filters are used, and the final True restores the entry timestamps.
      zip.ExtractZip(sourceFileName, targetFolderName, FastZip.Overwrite.Always, Nothing, Nothing, Nothing, True)

      IO.File.Delete(sourceFileName)

   End Sub

   ' Download text file from remote server or from local folder and unzip them
   Function DownloadText(ByVal Path As String, ByVal Folder As String, ByVal File As String, ByVal CodePage As Integer, Optional ByVal Silent As Boolean = False) As String

      ' This fixed temp name is shared with DownloadReader.
      Dim ZipName As String = System.IO.Path.GetTempPath + "bridatia.tmp"
      Dim SourceURL As String

      If IO.File.Exists(ZipName) Then IO.File.Delete(ZipName)

      ' When Silent is set, a failed fetch returns an empty string instead of throwing. Any remote
      ' error is reported as "not exists", and the original message is lost.
      If Path.StartsWith("http://") Then
         SourceURL = Path & "/" & Folder & "/" & File
         Try
            My.Computer.Network.DownloadFile(SourceURL, ZipName)
         Catch ex As Exception
            If Silent Then Return ""
            Throw New Exception("File " & SourceURL & " not exists")
         End Try
      Else
         SourceURL = Path & "\" & File
         If IO.File.Exists(SourceURL) Then
            IO.File.Copy(SourceURL, ZipName)
         Else
            If Silent Then Return ""
            Throw New Exception("File " & SourceURL & " not exists")
         End If
      End If

      Dim Stream As ZipInputStream

      Stream = New ZipInputStream(IO.File.OpenRead(ZipName))
      ' Only the first zip entry is read, and any others are ignored.
      Stream.GetNextEntry()

      Dim Content As String
      Try
         Content = ReadFromBuffer(Stream, CodePage)
      Finally
         ' Closing in Finally also releases the temp file, so the Delete below can succeed even
         ' after a decode failure.
         Stream.Close()
      End Try

      IO.File.Delete(ZipName)

      ' A single leading character whose Asc value is 63 (the '?' code) is dropped. Any later ones
      ' are kept.
      If Content.Length > 0 AndAlso Asc(Content.Chars(0)) = 63 Then
         Return Content.Substring(1)
      Else
         Return Content
      End If

   End Function

   ' Read text from stream to buffer and try solve problem wit codepages and ANSI/UTF8
   Private Function ReadFromBuffer(ByVal stream As ZipInputStream, codePage As Integer) As String

      ' The data is read in chunks of 2049 bytes, because VB array bounds are inclusive. One
      ' decoder is kept across chunks, so a multibyte character split at a chunk boundary is still
      ' decoded correctly. The UTF-8 decoder passes a byte-order mark through as a character.
      Dim result As New Text.StringBuilder
      Dim Size As Integer

      Dim buffer = New Byte(2048) {}
      Dim decoder As Text.Decoder = Nothing
      Do

         Size = stream.Read(buffer, 0, buffer.Length)
         If decoder Is Nothing Then
            ' The encoding is chosen once, from the first chunk. If fewer than three bytes were
            ' read, the unread slots are still zero, so the check simply fails rather than
            ' throwing.
            If buffer(0) = &HEF AndAlso buffer(1) = &HBB AndAlso buffer(2) = &HBF Then
               decoder = Text.Encoding.UTF8.GetDecoder
            Else
               decoder = Text.Encoding.GetEncoding(codePage).GetDecoder
            End If
         End If

         ' On the final zero-byte read this sizes an empty array, so nothing is appended before
         ' the loop ends.
         Dim chars(decoder.GetCharCount(buffer, 0, Size) - 1) As Char
         decoder.GetChars(buffer, 0, Size, chars, 0)

         result.Append(chars)

      Loop While Size > 0

      Return result.ToString()

   End Function

   ' Download zipped file to local folder and return desaltered stream
   Function DownloadReader(ByVal Path As String, ByVal Folder As String, ByVal File As String, ByVal CodePage As Integer, ByRef Size As Integer, ByRef Name As String) As StreamReader

      ' Size receives the byte length of the zip, not of the entry. Name receives the first
      ' entry's name, and the reader starts at that entry.
      Dim ZipName As String = System.IO.Path.GetTempPath & "bridatia.tmp"
      If IO.File.Exists(ZipName) Then IO.File.Delete(ZipName)

      Dim SourceURL As String
      If Path.StartsWith("http://") Then
         SourceURL = Path & "/" & Folder & "/" & File
         My.Computer.Network.DownloadFile(SourceURL, ZipName)
      Else
         SourceURL = Path & "\" & File
         If IO.File.Exists(SourceURL) Then
            IO.File.Copy(SourceURL, ZipName)
         Else
            Throw New Exception("File " & SourceURL & " not exists")
         End If
      End If

      Size = CInt(New FileInfo(ZipName).Length)

      Dim stream As ZipInputStream = New ZipInputStream(IO.File.OpenRead(ZipName))
      Name = stream.GetNextEntry.Name

      ' CodePage only decides whether the reader detects byte-order marks. Otherwise the
      ' StreamReader decodes as UTF-8.
      Return New StreamReader(stream, CodePage <> 0)

   End Function

#End Region

#Region " Database "

   ''' <summary>
   ''' The connection must be closed on entry, because Open fails on an open connection. It is
   ''' closed again in Finally whether the batch succeeds or fails.
   ''' </summary>
   Sub ExecuteBatch(ByVal Connection As SqlConnection, ByVal CommandText As String, ByVal DatabaseName As String)
      Dim L() As String
      Dim PartText As String
      Dim i As Integer = 0

      ' The script is split on lines holding only GO in any case. For example, "A\nGO\nB" gives
      ' two parts, and a failure in B reports batch no. 2.
      L = New Regex("^\s*GO\s*$", RegexOptions.IgnoreCase Or RegexOptions.Multiline).Split(CommandText)
      PartText = ""

      Dim Command As New SqlCommand
      Try
         With Command
            .Connection = Connection
            .CommandType = CommandType.Text
            .Connection.Open()
            .Connection.ChangeDatabase(DatabaseName)
            For Each PartText In L
               ' Parts that are empty once line breaks and surrounding spaces are removed are
               ' skipped and not counted.
               If Trim(Replace(PartText, vbCrLf, "", 1, -1, CompareMethod.Binary)) <> "" Then
                  Command.CommandText = PartText
                  i = i + 1
                  Command.ExecuteNonQuery()
               End If
            Next
         End With
      Catch ex As Exception
         ' The counter is 1-based, so a failure in Open or ChangeDatabase reports batch 0 with
         ' empty text. Tabs are widened so the message reads evenly.
         Throw New Exception("Error in batch no. " & i & vbCrLf & Trim(PartText.Replace(vbTab, "    ")) & vbCrLf & vbCrLf & ex.Message)
      Finally
         Command.Connection.Close()
      End Try

      Command = Nothing

   End Sub

#End Region

#Region " Conversion "

   ' Replace letter with diacritics
   Function RemoveDiacritics(ByVal s As String) As String

      ' FormD splits "é" into "e" plus a combining mark, and the marks are then dropped, giving
      ' "e". Letters with no decomposition, such as "ł", are kept. The result is not recomposed.
      s = s.Normalize(Text.NormalizationForm.FormD)

      Dim sb As New Text.StringBuilder

      For i As Integer = 0 To s.Length - 1
         If CharUnicodeInfo.GetUnicodeCategory(s(i)) <> UnicodeCategory.NonSpacingMark Then sb.Append(s(i))
      Next

      Return sb.ToString

   End Function

   ' Implement missing function in Silverlight
   Function IsNull(ByVal Value As Object, ByVal NullReplacement As Object) As Object
      ' Only DBNull is replaced. A plain Nothing is returned as is, and IIf evaluates both
      ' arguments.
      Return IIf(IsDBNull(Value), NullReplacement, Value)
   End Function

#End Region

#Region " Identifiers "

   ''' <summary>
   ''' Returns the part after the last backslash, so "ABC\xyz" gives "xyz". A name without a domain
   ''' is returned unchanged.
   ''' </summary>
   Function GetUserName() As String

      Dim UserName As String = Security.Principal.WindowsIdentity.GetCurrent().Name

      If UserName.Contains("\") Then
         Dim Parts As String() = UserName.Split("\")
         GetUserName = Parts(Parts.GetUpperBound(0))
      Else
         Return UserName
      End If

   End Function

   ''' <summary>
   ''' Each baseboard found overwrites the result with "Manufacturer_SerialNumber", so the last one
   ''' wins. No rows leave an empty string, and any WMI failure gives "unknown".
   ''' </summary>
   Function GetSerialNumber() As String
      GetSerialNumber = ""
      Try
         Dim Search As Object = New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
         Dim Info As ManagementBaseObject

         For Each Info In Search.Get()
            GetSerialNumber = Info("Manufacturer") & "_" & Info("SerialNumber")
         Next
      Catch ex As Exception
         GetSerialNumber = "unknown"
      End Try
      Return GetSerialNumber
   End Function

   ''' <summary>
   ''' Two empty strings count as valid. Otherwise the SHA-1 of the ASCII bytes of Value is checked
   ''' against the base64 DSA signature, using the public key parameters embedded here. Non-ASCII
   ''' characters become '?' before hashing. Invalid base64 throws, because it is not caught.
   ''' </summary>
   Function ConfirmSignedHash(ByVal Value As String, ByVal SignedHash As String) As Boolean
      If (Value = "") AndAlso (SignedHash = "") Then Return True
      Dim byteSource() As Byte = System.Text.Encoding.ASCII.GetBytes(Value)
      Dim dsaFormatter As DSASignatureDeformatter
      Dim sha As SHA1Managed = New SHA1Managed()
      Dim hash() As Byte = sha.ComputeHash(byteSource)
      Dim barray() As Byte = Convert.FromBase64String(SignedHash)
      Dim provider As New DSACryptoServiceProvider
      provider.FromXmlString("<DSAKeyValue><P>9gn+D37LRzqyW7ccdmkRGan/hJ7hrtZkdlnXRVZVmx9Du4GJFdt2um3oa1+JSR/dLUx17ddZeJVJ6JYbw91Pb77Qadga6rZhDfnSyjV63cy8OsQv3+PUCl2uOQsHBD+nrCAcMHdEnQGo73mhNftjRRm0jSau+murTX5jrQkVbd0=</P><Q>5ydLFtQvVXUcxQ3Qov2j9XVqzYE=</Q><G>tjhkDV+16S2T4tA+whlKPlsX8T/dDJM46nDmLITrmcU2HWTEQfHftANFXaGu1S1lYlfUp9HWGlIUtpQDpvc/uCGTPFXDWIwxpxj+xl/7TrBDPr6gnRrG84k6yph7Pki9zpmNRxKCpbzwb0VEYhvT7p/wsf8APwZ2YaaRJuQNmFw=</G><Y>z4gVS+Bql6pUi5Wc5xp1UtxMSZJZArUJpEsQO6gJqAz7BaUZyGaBpDWbf+/G06Zf1OOIdJs0rCuExHyWFji6RLuR6VykeKKDyMznCXXTFfwYgY8V77Kd/xO1GVKCKEMoMJyibOv8sEpVmY17TYXYQ+6WLWM910JpyqM/6pzOWms=</Y><J>AAAAARB8TudZqChFXUw7RdmLZ+DSlekTjTQ6ZeXwN9TgCbYcpRTy0gupT8soWlj4hFn1ZC7pKN/apyMOQ1k2hzamhyA6S/rHaHQ8Ne/QZKZeQF68+nL3+havpcCUWr5I4SVPMi8zAmExKfMbbqxT3A==</J><Seed>Ua9jbOjKNX24+CjVxKuA+kiLVIQ=</Seed><PgenCounter>AeI=</PgenCounter></DSAKeyValue>")
      dsaFormatter = New DSASignatureDeformatter(provider)
      'Set the hash algorithm to SHA1.
      dsaFormatter.SetHashAlgorithm("SHA1")
      Return dsaFormatter.VerifySignature(hash, barray)
   End Function

#End Region

#Region " Format text "

   ''' <summary>
   ''' Wraps the content in an HTML page whose style block comes from the Style resource.
   ''' </summary>
   Function GetHtml(ByVal content As String)
      Return String.Format("<html><head><style>{0}</style></head><body>{1}</body></html>", My.Resources.Resource.Style, content)
   End Function

   Function GetHtml(ByVal content As String, Config As Config)
      Dim Copyright As String
      If Not String.IsNullOrEmpty(Config.ApplicationPath) AndAlso Config.ApplicationPath.ToLower.Contains("pigmatic") Then
         Copyright = My.Resources.Resource.CopyrightRalvorio
      Else
         Copyright = My.Resources.Resource.CopyrightDalroria
      End If
      Return GetHtml(String.Format(content, Config.DatabaseName, Config.ContactName, Config.ContactEmail, Config.ContactPhone)) + Copyright
   End Function

   ''' <summary>
   ''' Known compatibility levels map to their release year. Any other value gives 0.
   ''' </summary>
   Function GetSqlVersion(ByVal CompatibilityLevel As Integer) As Short

      Select Case CompatibilityLevel
         Case SqlCompatibilityLevel.SQL_2008
            Return 2008
         Case SqlCompatibilityLevel.SQL_2012
            Return 2012
         Case SqlCompatibilityLevel.SQL_2014
            Return 2014
         Case SqlCompatibilityLevel.SQL_2016
            Return 2016
         Case SqlCompatibilityLevel.SQL_2017
            Return 2017
         Case SqlCompatibilityLevel.SQL_2019
            Return 2019
         Case SqlCompatibilityLevel.SQL_2022
            Return 2022
         Case Else
            Return 0
      End Select

   End Function

#End Region

#Region " File IO "

   Function GetFileMD5(ByVal path As String) As String
      Return GetFileMD5(New FileInfo(path))
   End Function

   ''' <summary>
   ''' The hash is returned as 32 uppercase hex digits with the dashes removed.
   ''' </summary>
   Function GetFileMD5(ByVal F As FileInfo) As String

      Dim br As New BinaryReader(F.OpenRead)
      Dim Result As String = BitConverter.ToString(New System.Security.Cryptography.MD5CryptoServiceProvider().ComputeHash(br.BaseStream)).Replace("-", "")
      br.Close()

      Return Result

   End Function

   ''' <summary>
   ''' Returns the first line that is not empty; a line of spaces counts as non-empty. A missing
   ''' file, or a file with only empty lines, gives String.Empty. The whole file is read first.
   ''' </summary>
   Function GetFirstLine(ByVal path As String) As String
      Dim l As String
      If File.Exists(path) Then
         For Each l In File.ReadAllLines(path)
            If Not String.IsNullOrEmpty(l) Then Return l
         Next
      End If
      Return String.Empty
   End Function

#End Region

End Module
