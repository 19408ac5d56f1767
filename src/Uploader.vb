''' <summary>
''' Uploads files the user chooses to a remote project service as a background process. SelectFiles
''' fills the shared UploadInfos list from a file dialog, DescribeFiles lets the user add
''' descriptions in a form, and Start then runs on a BackgroundWorker and passes each entry to
''' UploadFile. UploadFile fills in the size, date and MD5 and calls PrepareUpload. It then packs a
''' non-zip file into a temporary zip, sends the bytes from the UploadSize offset onward in blocks
''' through UploadData, and finishes with ConfirmUpload. Cancellation is checked between files and
''' between blocks.
''' </summary>
Public Class Uploader : Inherits BackgroundProcess
    Private Const MAX_FILES_COUNT As Integer = 100
    Private Const MAX_FILE_SIZE As Integer = 25000000

    Private pUploadService As Dalroria.ProjectServiceWse
    Private pParentForm As Form
    ''' <summary>
    ''' Shared by SelectFiles, DescribeFiles and Start; repeated SelectFiles calls add to it rather
    ''' than replace it.
    ''' </summary>
    Private pUploadInfos As New List(Of Dalroria.UploadInfo)
    Private pFileTypeName As String
    ''' <summary>
    ''' Keeps the form's checkbox state between DescribeFiles calls.
    ''' </summary>
    Private pSingleComment As Boolean = True
    Public Sub New(ByVal UploadService As Dalroria.ProjectServiceWse, ByVal ParentForm As Form, Optional ByVal Log As ILogWriter = Nothing)
        pUploadService = UploadService
        pParentForm = ParentForm
        pLog = Log
    End Sub
    Public ReadOnly Property UploadInfos() As List(Of Dalroria.UploadInfo)
        Get
            Return pUploadInfos
        End Get
    End Property

    Public ReadOnly Property FileTypeName() As String
        Get
            Return pFileTypeName
        End Get
    End Property
    Public Sub SelectFiles(ByVal InitialDirectory As String, ByVal FileTypeName As String, ByVal FileTypeMask As String)
        Dim OD As New OpenFileDialog
        OD.InitialDirectory = InitialDirectory
        pFileTypeName = FileTypeName
        OD.Filter = FileTypeName & "(" & FileTypeMask & ")|" & FileTypeMask
        OD.Multiselect = True
        If OD.ShowDialog = DialogResult.OK Then
            For Each FN As String In OD.FileNames
                ' The count is checked before each add, so the 101st file throws, and files added
                ' before the throw stay in the list.
                If pUploadInfos.Count = MAX_FILES_COUNT Then
                    Throw New Exception("Max " & CStr(MAX_FILES_COUNT) & " files can be uploaded at once")
                End If
                Dim UI As New Dalroria.UploadInfo
                UI.SourceFile = FN
                UI.SourceFileType = LCase(IO.Path.GetExtension(FN))
                UI.FileName = IO.Path.GetFileNameWithoutExtension(FN)
                UI.FileNameUID = Guid.NewGuid
                ' A file of 25,000,000 bytes or more throws after its UploadInfo is built but
                ' before it is added.
                If FileLen(FN) >= MAX_FILE_SIZE Then
                    Throw New Exception("Max size of file to upload is" & CStr(MAX_FILE_SIZE))
                End If
                pUploadInfos.Add(UI)
            Next
        Else
            ' Cancelling the dialog throws OperationCanceledException, which callers can tell
            ' apart from the limit errors.
            Throw New OperationCanceledException
        End If
        OD = Nothing
    End Sub
    Public Sub DescribeFiles()
        With New FrmDescribeFiles
            .chbMultiComment.Checked = pSingleComment
            .UI = pUploadInfos
            If .ShowDialog(pParentForm) = DialogResult.OK Then
                pSingleComment = .chbMultiComment.Checked
            Else
                ' On cancel every description is cleared, including ones typed in earlier calls.
                For Each UI As Dalroria.UploadInfo In pUploadInfos
                    UI.Description = ""
                Next
            End If
        End With
    End Sub

    Public Overrides Sub Start(ByRef BW As System.ComponentModel.BackgroundWorker)
        Try
            MyBase.Start(BW)
            For I As Integer = 0 To UploadInfos.Count - 1
                UploadFile(UploadInfos(I))
                If CancellationPending Then Exit For
            Next
            Progress("OK", ILogWriter.LineStyle.Description, -1)
        Catch X As Exception
            Dim XMsg As String = X.Message
            ' When the message carries text between "<<<<" and ">>>>", only that text is rethrown.
            ' For example, "x<<<<Disk full>>>>y" and "<<<<Disk full>>>>" give "Disk full".
            Dim XIdx As Integer = XMsg.IndexOf("<<<<")
            If XIdx >= 0 Then
                XMsg = XMsg.Substring(XIdx + 4)
                XIdx = XMsg.IndexOf(">>>>")
                If XIdx >= 0 Then XMsg = Left(XMsg, XIdx)
            End If
            Throw New Exception(XMsg)
        End Try
    End Sub

    Public Function UploadFile(ByRef UI As Dalroria.UploadInfo) As Boolean
        Try
            Dim FI As New IO.FileInfo(UI.SourceFile)
            UI.FileSize = CInt(FI.Length)
            ' The date, truncated to the minute, is also used as the zip entry time below.
            UI.FileDate = Tools.FixDate(FI.LastWriteTime, Tools.DateAccuracy.Minute)
            UI.FileMD5 = Tools.GetFileMD5(FI)
            pUploadService.PrepareUpload(UI)
            Dim SourceFile As String
            If UI.SourceFileType = "zip" Then
                SourceFile = UI.SourceFile
            Else
                ' A non-zip source is copied into a new temporary zip with one entry named after
                ' the file without its extension, and that zip is what gets sent.
                SourceFile = IO.Path.GetTempPath & Guid.NewGuid.ToString & ".zip"
                Dim ZOS As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(IO.File.Create(SourceFile))
                Dim ZE As New ICSharpCode.SharpZipLib.Zip.ZipEntry(UI.FileName)
                ZE.DateTime = UI.FileDate
                ZOS.PutNextEntry(ZE)
                Dim FS As IO.FileStream = FI.OpenRead
                Dim I As Integer
                Dim Buffer(4096) As Byte ' Local buffer 
                Do
                    I = FS.Read(Buffer, 0, Buffer.Length)
                    ZOS.Write(Buffer, 0, I)
                Loop While I > 0
                FS.Close()
                ZOS.Close()
            End If
            FI = New IO.FileInfo(SourceFile)
            Dim BR As New IO.BinaryReader(FI.OpenRead)
            ' UI.UploadSize, read after PrepareUpload, is treated as the count of bytes already on
            ' the server, so the transfer resumes from there.
            Dim XferPos As Long = UI.UploadSize
            Dim UploadSize As Long = FI.Length
            Dim BlockSize As Long
            ' When all bytes are already there, nothing is sent and ConfirmUpload is not called.
            If XferPos = UploadSize Then
                'already transferred
                Progress("Soubor " & FI.Name & " již na serveru je, není třeba jej znovu odesílat", ILogWriter.LineStyle.Proggress, -1)
                BR.Close()
            Else
                If XferPos > 0 Then
                    Progress("Část souboru " & FI.Name & " již byla přenesena dříve," & ControlChars.NewLine _
                    & "nyní bude odeslána již jen jeho zbývající část", ILogWriter.LineStyle.Message, -1)
                End If
                BR.BaseStream.Position = XferPos
                Dim BlockCount As Integer
                'calc blocksize
                BlockSize = (UploadSize - XferPos) \ 5
                BlockSize = CLng(Math.Round(BlockSize / 10000, 0) * 10000)
                If BlockSize < 10000 Then BlockSize = 10000
                If BlockSize > 200000 Then BlockSize = 200000
                Progress(UI.FileName & ":" & vbTab & Format(XferPos / UploadSize, "0 %"), ILogWriter.LineStyle.Proggress, -2)
                ' Only whole blocks are counted here. In the first case above, 6 blocks send
                ' 1,200,000 bytes and the last 34,567 go in the shorter block below.
                BlockCount = CInt(Microsoft.VisualBasic.Int((UploadSize - XferPos) / BlockSize))
                Dim B(BlockSize - 1) As Byte
                For I As Integer = 1 To BlockCount
                    ' Cancelling exits before ConfirmUpload, and the function returns its default
                    ' False.
                    If CancellationPending Then BR.Close() : Exit Function
                    BR.Read(B, 0, CInt(BlockSize))
                    pUploadService.UploadData(UI.FileUID, B)
                    XferPos += BlockSize
                    Progress(UI.FileName & ":" & vbTab & Format(XferPos / UploadSize, "0 %"), ILogWriter.LineStyle.Proggress, -2)
                Next
                If XferPos < UploadSize Then
                    If CancellationPending Then BR.Close() : Exit Function
                    Dim F As Long = UploadSize - XferPos
                    ReDim B(F - 1)
                    BR.Read(B, 0, CInt(F))
                    pUploadService.UploadData(UI.FileUID, B)
                    XferPos += F
                    Progress(UI.FileName & ":" & vbTab & Format(XferPos / UploadSize, "0 %"), ILogWriter.LineStyle.Proggress, -2)
                End If
                BR.Close()

                ' FileSize is replaced by the length of the file actually sent, which is the zip
                ' when one was made.
                UI.FileSize = CInt(UploadSize)
                pUploadService.ConfirmUpload(UI)
                If UI.Uploaded = False Then
                    Progress("Upload souboru se nezdařil", ILogWriter.LineStyle.Err, -1)
                End If
            End If
            ' Only a temporary zip is deleted; a source sent as it is stays in place.
            If SourceFile <> UI.SourceFile Then IO.File.Delete(SourceFile)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
