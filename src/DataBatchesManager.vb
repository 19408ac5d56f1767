Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Xml
Imports BridaTia.Dalroria

''' <summary>
''' Turns pending rows of a site database's Changes table into numbered batch files and uploads them
''' to a web project service. CreateDataBatch reads the site id and a checksum, works out the next
''' batch number and row range, and writes a text file. It then zips that file and records the batch
''' in rep.DataBatches. SendDataBatches later lists unsent batches by rebuilding the same file
''' names, registers each with ProjectService and queues it on Uploader. ConfirmBatch stamps a batch
''' as sent. Every database step opens, switches and closes a connection from pConfig.SqlCommand.
''' </summary>
Public Class DataBatchesManager

#Region "ClassVariables"

    ''' <summary>
    ''' Supplies each step's SqlCommand and connection, plus the web server name, site credentials,
    ''' API version and the folder where batch files are written.
    ''' </summary>
    Private pConfig As Config
    Private pLog As ILogWriter
    ''' <summary>
    ''' Owner for the dialogs and runner for background uploads; when it is Nothing, SendDataBatches
    ''' uploads synchronously and confirms the batches itself.
    ''' </summary>
    Private pParentForm As MainForm
    ''' <summary>
    ''' Created on first use by the Uploader property and then kept, so its queue outlives a single
    ''' send.
    ''' </summary>
    Private pU As Uploader
    ''' <summary>
    ''' Created and configured once by the ProjectService property, then reused for every file
    ''' registration.
    ''' </summary>
    Private pPS As ProjectServiceWse

#End Region

    Public Sub New(ByVal Config As Config, ByVal Log As ILogWriter, ByVal ParentForm As MainForm)
        pConfig = Config
        pLog = Log
        pParentForm = ParentForm
    End Sub

#Region "DataSourceAdding"

    ''' <summary>
    ''' Downloads the web server's list of data sources for DatabaseName and offers only site ids
    ''' not already in DataSources. Each checked entry is inserted into rep.datasources of the
    ''' database named by FileName. Cancelling the dialog raises OperationCanceledException to the
    ''' caller; every other failure is only logged.
    ''' </summary>
    Public Sub AddDataSource(ByVal DatabaseName As String, ByVal FileName As String, ByVal DataSources As DataTable)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Try
            Dim Url = String.Format("http://{0}/xml/datasources.aspx?id={1}&pwd={2}&db={3}", pConfig.WebServer, pConfig.SiteId, pConfig.SitePwd, DatabaseName)
            doc.Load(Url)
            Dim Node As XmlNode
            Dim AddDataSourceForm As New frmAddDataSource
            Dim Item As ListViewItem
            ' Each DataSource element needs SiteID, Client and Site attributes; a missing one
            ' makes .Value throw, which lands in the outer catch and abandons the whole list.
            For Each Node In doc.SelectNodes("/DataSources/DataSource")
                Dim id As Integer = Node.Attributes("SiteID").Value
                ' Rows.Contains searches by the table's primary key, so DataSources must be keyed
                ' on the site id; a table with no primary key makes this throw.
                If Not DataSources.Rows.Contains(id) Then
                    Dim DataSource As New DataSource
                    DataSource.Id = id
                    DataSource.Client = Node.Attributes("Client").Value
                    DataSource.Site = Node.Attributes("Site").Value
                    AddDataSourceForm.Datasources.Add(DataSource)
                End If
            Next
            If AddDataSourceForm.Datasources.Count > 0 Then
                'Refresh List
                AddDataSourceForm.LoadItems("")

                ' Short lists hide the search box, and longer ones get a taller window: 9 new
                ' sources show no search box, while 10 set the height to 450.
                If AddDataSourceForm.Datasources.Count < 10 Then
                    AddDataSourceForm.txtFind.Visible = False
                Else
                    AddDataSourceForm.Height = 450
                End If
                If AddDataSourceForm.ShowDialog(pParentForm) = Windows.Forms.DialogResult.OK Then
                    ' The site id is read from the item text and the client and site names from
                    ' sub-items 1 and 2, so the list columns must keep that order.
                    For Each Item In AddDataSourceForm.ListView1.CheckedItems
                        ' Each checked item gets its own try block, so a failing insert is logged
                        ' and the remaining items are still written.
                        Dim Cmd = pConfig.SqlCommand
                        Try
                            Cmd.CommandText = "INSERT rep.datasources(SiteID,ClientName,SiteName,DatabaseName) VALUES(@SiteID,@ClientName,@SiteName,@DatabaseName)"
                            Cmd.Parameters.Clear()
                            Cmd.Parameters.AddWithValue("@SiteID", CInt(Item.Text))
                            Cmd.Parameters.AddWithValue("@ClientName", Item.SubItems(1).Text)
                            Cmd.Parameters.AddWithValue("@SiteName", Item.SubItems(2).Text)
                            Cmd.Parameters.AddWithValue("@DatabaseName", DatabaseName)
                            Cmd.Connection.Open()
                            ' The row goes into the database named by FileName; DatabaseName is
                            ' only stored as a column value.
                            Cmd.Connection.ChangeDatabase(FileName)
                            Cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                        Finally
                            Cmd.Connection.Close()
                        End Try
                        Cmd = Nothing
                    Next
                Else
                    'Cancel Operation
                    Throw New OperationCanceledException
                End If
            Else
                MsgBox(My.Resources.Resource.MsgNoneNewDataSources, MsgBoxStyle.Information)
            End If
            AddDataSourceForm = Nothing
        Catch ex As OperationCanceledException
            ' Rethrown on purpose so the caller can stop when the user cancels; the general catch
            ' below would otherwise swallow it.
            Throw
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one data source from a local XML file whose root element carries SiteID, Client and
    ''' Site attributes, and inserts it into rep.datasources of database FileName under
    ''' DatabaseName. A missing attribute, a non-numeric id or a database error is logged and leaves
    ''' no row.
    ''' </summary>
    Private Sub AddDataSourceOffline(ByVal DatabaseName As String, ByVal FileName As String, ByVal DocPath As String)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Try
            doc.Load(DocPath)
            Dim id As String = doc.DocumentElement.Attributes("SiteID").Value
            Dim Client As String = doc.DocumentElement.Attributes("Client").Value
            Dim Site As String = doc.DocumentElement.Attributes("Site").Value
            Dim DBName As String = doc.DocumentElement.Attributes("Database").Value
            Dim Cmd = pConfig.SqlCommand
            Try
                Cmd.CommandText = "INSERT rep.datasources(SiteID,ClientName,SiteName,DatabaseName) VALUES(@SiteID,@ClientName,@SiteName,@DatabaseName)"
                Cmd.Parameters.Clear()
                ' CInt throws on a non-numeric SiteID; the inner catch logs it and no row is
                ' written.
                Cmd.Parameters.AddWithValue("@SiteID", CInt(id))
                Cmd.Parameters.AddWithValue("@ClientName", Client)
                Cmd.Parameters.AddWithValue("@SiteName", Site)
                Cmd.Parameters.AddWithValue("@DatabaseName", DatabaseName)
                Cmd.Connection.Open()
                Cmd.Connection.ChangeDatabase(FileName)
                Cmd.ExecuteNonQuery()
            Catch ex As Exception
                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Finally
                Cmd.Connection.Close()
            End Try
            Cmd = Nothing
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        End Try
    End Sub

#End Region

#Region "Output"

    ''' <summary>
    ''' Builds one batch. It reads the last batch's end row, gathers the unbatched Changes rows and
    ''' checks three rules: there is at least one row, the checksum is unchanged and the rows follow
    ''' on without a gap. It then writes the text file, zips it, and in one transaction tags the
    ''' rows and records the batch. For example, if batch 7 ended at row 1500 and rows 1501–1620 are
    ''' pending, it writes batch 8 covering 120 rows.
    ''' </summary>
    Public Sub CreateDataBatch(ByVal DatabaseName As String, ByVal DatabaseFileName As String)
        Dim LogLine As Integer
        Dim FileZipCreated As Boolean
        Dim LastRow As Integer = 0
        Dim FirstRow As Integer = 0
        Dim LastRowNumber As Integer = 0
        Dim RowCount As Integer = 0
        Dim dFileDate As String = ""
        Dim sFileName As String = ""
        'Create LastBatch number. It's necessary to define this file batch number 
        pLog.WriteLine(My.Resources.Resource.LogDataBatchCreating & " " & DatabaseFileName, ILogWriter.LineStyle.Title)
        ' DbSiteID and DbCheckSum throw on failure, and these calls are not wrapped here, so the
        ' method stops before any file is written.
        Dim fId As Integer = DbSiteID(DatabaseFileName)
        ' This silent checksum is taken first; a second one after the row range is read must equal
        ' it, or the batch is refused.
        Dim fCheckSum As String = DbCheckSum(DatabaseFileName, fId, True)
        'Begin Create and execute batch
        '1. Select last changed row from database
        'Declaration section
        Dim LastBatchNumber As Integer
        Dim BatchValid As Boolean
        Dim Cmd As SqlCommand
        Dim Reader As SqlDataReader
        Cmd = pConfig.SqlCommand
        Try
            pLog.WriteLine(My.Resources.Resource.LogCheckForLastBatchParamaters, ILogWriter.LineStyle.Description)
            Cmd.Connection.Open()
            Cmd.Connection.ChangeDatabase(DatabaseFileName)
            ' Reads the newest batch. An empty table leaves both values at 0, so the first batch
            ' becomes number 1 and must start after row 0.
            Cmd.CommandText = "SELECT BatchNumber,LastRowNumber FROM rep.DataBatches WHERE BatchNumber=(SELECT MAX(BatchNumber) FROM rep.DataBatches)"
            Reader = Cmd.ExecuteReader
            If Reader.Read Then
                LastBatchNumber = Reader.GetValue(0)
                LastRowNumber = Reader.GetValue(1)
            Else
                LastBatchNumber = 0
                LastRowNumber = 0
            End If
            pLog.WriteLine(My.Resources.Resource.LogCheckForLastBatchParamaters & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True)
            pLog.WriteLine(My.Resources.Resource.logBatchNumber & vbTab & LastBatchNumber, ILogWriter.LineStyle.Proggress)
            pLog.WriteLine(My.Resources.Resource.LogBatchLastRow & vbTab & LastRowNumber, ILogWriter.LineStyle.Proggress)
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
        Dim CurrentBatchNumber As Integer = LastBatchNumber + 1

        Cmd = pConfig.SqlCommand
        Try
            pLog.WriteLine(My.Resources.Resource.LogCheckForNewBatchParameters, ILogWriter.LineStyle.Description)
            Cmd.Connection.Open()
            Cmd.Connection.ChangeDatabase(DatabaseFileName)
            ' Aggregates only rows not yet assigned to a batch; on an empty set MIN and MAX return
            ' NULL and COUNT returns 0.
            Cmd.CommandText = "SELECT Min(RowID),Max(RowID),Count(*) FROM Changes WHERE Changes.BatchNumber IS NULL"
            Reader = Cmd.ExecuteReader(CommandBehavior.CloseConnection)
            If Reader.Read Then
                ' IIf evaluates both branches, but GetValue returns DBNull.Value for NULL columns
                ' instead of throwing, so NULLs turn into 0.
                FirstRow = IIf(Reader.IsDBNull(0), 0, Reader.GetValue(0))
                LastRow = IIf(Reader.IsDBNull(1), 0, Reader.GetValue(1))
                RowCount = IIf(Reader.IsDBNull(2), 0, Reader.GetValue(2))
            End If
            pLog.WriteLine(My.Resources.Resource.LogCheckForNewBatchParameters & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True)
            pLog.WriteLine(My.Resources.Resource.logBatchNumber & vbTab & CurrentBatchNumber, ILogWriter.LineStyle.Proggress)
            pLog.WriteLine(My.Resources.Resource.LogBatchFirstRow & vbTab & FirstRow, ILogWriter.LineStyle.Proggress)
            pLog.WriteLine(My.Resources.Resource.LogBatchLastRow & vbTab & LastRow, ILogWriter.LineStyle.Proggress)
            pLog.WriteLine(My.Resources.Resource.LogBatchRowsCount & vbTab & RowCount, ILogWriter.LineStyle.Proggress)
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
        BatchValid = True
        If RowCount = 0 Then
            pLog.WriteLine(My.Resources.Resource.LogNoDataForBatch, ILogWriter.LineStyle.Err)
            BatchValid = False
        End If

        If BatchValid Then
            Dim tCheckSum As String = DbCheckSum(DatabaseFileName, fId, False)
            ' The whole block is compared, version line included, so any change to the data sum
            ' between the two reads stops the batch.
            If fCheckSum <> tCheckSum Then
                pLog.WriteLine("Data was changed during preparing batch", ILogWriter.LineStyle.Err)
                BatchValid = False
            End If
        End If

        If BatchValid Then
            'Check on first row
            LogLine = pLog.WriteLine(My.Resources.Resource.LogBatchContinuityTest & vbTab, ILogWriter.LineStyle.Description)
            ' The first unbatched row must follow the previous batch's last row: after a batch
            ' ending at 1500, row 1501 passes and row 1505 fails. Both values at 0 is also
            ' accepted.
            If FirstRow = 0 AndAlso LastRowNumber = 0 Then
                pLog.WriteLine(My.Resources.Resource.LogBatchFirstRow & vbTab & "OK", ILogWriter.LineStyle.Proggress)
            Else
                If FirstRow = LastRowNumber + 1 Then
                    pLog.WriteLine(My.Resources.Resource.LogBatchFirstRow & vbTab & "OK", ILogWriter.LineStyle.Proggress)
                Else
                    pLog.WriteLine(My.Resources.Resource.LogBatchFirstRow & vbTab & "ERR", ILogWriter.LineStyle.Err)
                    BatchValid = False
                    ' A gap, where the first pending row lies beyond the expected one, can be
                    ' closed at the user's choice. A first row at or below the previous end is
                    ' only logged. In either case BatchValid stays False, so no batch is made in
                    ' this run.
                    If FirstRow >= LastRowNumber + 1 Then
                        If MsgBox(String.Format(My.Resources.Resource.BatchContinuityError, vbCr), MsgBoxStyle.OkCancel, My.Resources.Resource.UnableCreateBatch) = MsgBoxResult.Ok Then
                            Dim sSQL As New Text.StringBuilder
                            sSQL.Append("SET IDENTITY_INSERT Changes ON")
                            sSQL.Append(vbCrLf)
                            ' Moves the row to the expected id: with LastRowNumber 1500 and
                            ' FirstRow 1505, row 1505 is copied as 1501 with IDENTITY_INSERT and
                            ' then deleted. The next run then starts at 1501.
                            sSQL.AppendFormat("INSERT INTO Changes(RowID,DateChange,SiteID,BatchNumber,AppCode,TableName,TableVersion,CommandType,RowData) SELECT {0},DateChange,SiteID,BatchNumber,AppCode,TableName,TableVersion,CommandType,RowData FROM Changes WHERE RowID={1}", LastRowNumber + 1, FirstRow)
                            sSQL.Append(vbCrLf)
                            sSQL.Append("SET IDENTITY_INSERT Changes OFF")
                            sSQL.Append(vbCrLf)
                            sSQL.AppendFormat("DELETE Changes WHERE RowID={0}", FirstRow)
                            sSQL.Append(vbCrLf)
                            pLog.WriteLine(sSQL.ToString, ILogWriter.LineStyle.Proggress)
                            Dim Cmd2 As SqlCommand = pConfig.SqlCommand
                            Try
                                Cmd2.Connection.Open()
                                Cmd2.Connection.ChangeDatabase(DatabaseFileName)
                                ' The copy and the delete run in one transaction, so either both
                                ' take effect or the rollback keeps the original row.
                                Cmd2.Transaction = Cmd2.Connection.BeginTransaction()
                                Cmd2.CommandText = sSQL.ToString
                                Cmd2.ExecuteNonQuery()
                                Cmd2.Transaction.Commit()
                                pLog.WriteLine(My.Resources.Resource.BatchContinuityErrorSolved, ILogWriter.LineStyle.Description)
                            Catch ex As Exception
                                If Cmd2.Transaction IsNot Nothing Then Cmd2.Transaction.Rollback()
                                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                                pLog.WriteLine(My.Resources.Resource.BatchContinuityProblemUnSolved, ILogWriter.LineStyle.Description)
                            Finally
                                Cmd2.Connection.Close()
                            End Try
                            Cmd2 = Nothing
                        End If
                    End If
                End If
            End If
        End If
        If BatchValid Then
            pLog.WriteLine("OK", ILogWriter.LineStyle.Description, LogLine, False, False)
            Directory.CreateDirectory(pConfig.BatchesPath)
            ' The name has the form DatabaseName_SiteId_BatchNumber with four-digit padding, so
            ' site 42 and batch 8 of Sales give Sales_0042_0008.txt. SendDataBatches and
            ' ConfirmBatch split this name on underscores and read parts 0 to 2, so that shape
            ' must be kept.
            sFileName = Path.Combine(pConfig.BatchesPath, DatabaseName & "_" & Format(fId, "0000") & "_" & Format(CurrentBatchNumber, "0000") & ".txt")
            Dim LineCount As Integer
            LogLine = pLog.WriteLine(My.Resources.Resource.LogBatchCreating, ILogWriter.LineStyle.Description)
            pLog.WriteLine(My.Resources.Resource.LogBatchCreateFile & " " & sFileName & vbTab, ILogWriter.LineStyle.Proggress)
            Dim Writer As New StreamWriter(sFileName)
            pLog.WriteLine(My.Resources.Resource.LogBatchCreateFile & " " & sFileName & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2, True)
            Try
                ' Header lines, followed by the three-line checksum block that DbCheckSum
                ' returned.
                Writer.WriteLine("DatabaseName: " & DatabaseName.ToUpper)
                Writer.WriteLine("SiteID: " & fId)
                Writer.WriteLine("BatchNumber: " & CurrentBatchNumber)
                Writer.WriteLine("FirstRow: " & FirstRow)
                Writer.WriteLine("LastRow: " & LastRow)
                Writer.WriteLine("RowsCount: " & RowCount)
                Writer.WriteLine(fCheckSum)

                Cmd = pConfig.SqlCommand
                Try
                    'Generate list of commands
                    pLog.WriteLine(My.Resources.Resource.logBatchCommandListGenerating, ILogWriter.LineStyle.Proggress)
                    ' Lists each distinct table, command type and version pair up to LastRow.
                    ' Capping at LastRow keeps out rows added after the count query, so the header
                    ' matches the rows written below.
                    Cmd.CommandText = String.Format("SELECT DISTINCT TableName,CommandType,TableVersion FROM Changes WHERE BatchNumber IS NULL and RowId<={0} ORDER BY TableName,CommandType,TableVersion", LastRow)
                    Cmd.Connection.Open()
                    Cmd.Connection.ChangeDatabase(DatabaseFileName)
                    Reader = Cmd.ExecuteReader
                    Dim CurrentTableName As String = ""
                    Dim TableCommands As String = ""
                    LineCount = 0
                    While Reader.Read
                        ' The rows are sorted by table, so a new name starts a new line and
                        ' LineCount counts tables. For example, (Orders,I,1) and (Orders,U,1)
                        ' become "Orders: I1,U1".
                        If Reader.GetString(0) <> CurrentTableName Then
                            CurrentTableName = Reader.GetString(0)
                            If TableCommands = "" Then
                                TableCommands = CurrentTableName & ": " & Reader.GetString(1) & Reader.GetValue(2)
                            Else
                                TableCommands = TableCommands & vbCrLf & CurrentTableName & ": " & Reader.GetString(1) & Reader.GetValue(2)
                            End If
                            LineCount = LineCount + 1
                        Else
                            TableCommands = TableCommands & "," & Reader.GetString(1) & Reader.GetValue(2)
                        End If
                    End While
                    Reader.Close()
                    Writer.WriteLine(TableCommands)
                    ' An 80-character rule of equals signs separates the header from the data
                    ' rows.
                    Writer.WriteLine(StrDup(80, "="))
                    pLog.WriteLine(My.Resources.Resource.logBatchCommandListGenerating & vbTab & LineCount, ILogWriter.LineStyle.Proggress, -2, True)
                Catch ex As Exception
                    pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                    Throw New Exception(My.Resources.Resource.LogFailed)
                Finally
                    Cmd.Connection.Close()
                End Try
                Cmd = Nothing
                Cmd = pConfig.SqlCommand
                Try
                    pLog.WriteLine(My.Resources.Resource.LogBatchGeneratingDataRows, ILogWriter.LineStyle.Proggress)
                    ' The data rows come in RowID order, with the date in style 121 (yyyy-mm-dd
                    ' hh:mi:ss.mmm). Each line is RowID,'date','table',version,'command', followed
                    ' by RowData as stored.
                    Cmd.CommandText = String.Format("SELECT RowID,Convert(varchar(25),DateChange,121) as Date,TableName,TableVersion,CommandType,RowData FROM Changes WHERE BatchNumber IS NULL and RowId<={0} ORDER BY RowID", LastRow)
                    Cmd.Connection.Open()
                    Cmd.Connection.ChangeDatabase(DatabaseFileName)
                    Reader = Cmd.ExecuteReader
                    Dim sData As String
                    Dim rCount As Integer = 0
                    While Reader.Read
                        sData = Reader.GetValue(0) & ",'" & Reader.GetValue(1) & "','" & Reader.GetValue(2) & "'," & Reader.GetValue(3) & ",'" & Reader.GetValue(4) & "'," & Reader.GetValue(5)
                        ' Ends up holding the date of the last row written, which has the highest
                        ' RowID; it is later cut down to eight digits for LastEventDate.
                        dFileDate = Reader.GetValue(1)
                        rCount = rCount + 1
                        Writer.WriteLine(sData)
                        If rCount Mod 1000 = 0 Then
                            pLog.WriteLine(My.Resources.Resource.LogBatchGeneratingDataRows & vbTab & rCount & "/" & RowCount, ILogWriter.LineStyle.Proggress, -2, True)
                        End If
                    End While
                    Reader.Close()
                    pLog.WriteLine(My.Resources.Resource.LogBatchGeneratingDataRows & vbTab & rCount & "/" & RowCount, ILogWriter.LineStyle.Proggress, -2, True)
                    ' Set only after every row has been written. Any earlier failure is rethrown
                    ' as LogFailed, logged by the outer catch, and leaves no zip and no database
                    ' update.
                    FileZipCreated = True
                Catch ex As Exception
                    pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                    Throw New Exception(My.Resources.Resource.LogFailed)
                Finally
                    Cmd.Connection.Close()
                End Try
                Cmd = Nothing
                pLog.WriteLine("OK" & vbTab & "OK", ILogWriter.LineStyle.Description, LogLine)
            Catch ex As Exception
                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Finally
                Writer.Close()
            End Try
        End If
        If FileZipCreated Then
            'Create zipped batch file and replace txt file with it
            'Zip of newly created txt file using SharpZip

            'Update current batch number in site db
            Dim Size As Long = New IO.FileInfo(sFileName).Length
            ' Size has to be read from the text file before this call, because CompressBatch
            ' deletes that file.
            Dim CompressedSize As Long = New IO.FileInfo(CompressBatch(sFileName)).Length
            Cmd = pConfig.SqlCommand
            Try
                Cmd.Connection.Open()
                Cmd.Connection.ChangeDatabase(DatabaseFileName)
                Cmd.Transaction = Cmd.Connection.BeginTransaction()
                ' Tagging the rows and inserting the batch record run in one transaction, again
                ' capped at LastRow so later rows wait for the next batch. If it rolls back, the
                ' rows stay unbatched and the next run recomputes the same batch number.
                Cmd.CommandText = String.Format("UPDATE Changes SET BatchNumber={0} WHERE BatchNumber IS NULL and RowId<={1}", CurrentBatchNumber, LastRow)
                Cmd.ExecuteNonQuery()
                ' LastEventDate takes the first eight characters of the last row's date with the
                ' hyphens removed, giving its year, month and day digits.
                Cmd.CommandText = String.Format("INSERT INTO rep.DataBatches(BatchNumber,LastRowNumber,[Size],CompressedSize,LastEventDate) VALUES ({0},{1},{2},{3},'{4}')", CurrentBatchNumber, LastRow, Size, CompressedSize, Left(dFileDate.Replace("-", ""), 8))
                Cmd.ExecuteNonQuery()
                Cmd.Transaction.Commit()
            Catch ex As Exception
                If Cmd.Transaction IsNot Nothing Then Cmd.Transaction.Rollback()
                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Finally
                Cmd.Connection.Close()
            End Try
            Cmd = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes a zip with the same base name next to the text file. It adds the file picked out by
    ''' the name filter from that folder, without recursing, then deletes the text file and returns
    ''' the zip path.
    ''' </summary>
    Private Function CompressBatch(ByVal FileName As String) As String
        Dim fPath As String = Path.GetDirectoryName(FileName)
        Dim fName As String = Path.GetFileNameWithoutExtension(FileName)
        Dim ZipFileName As String = fPath & "\" & fName & ".zip"
        Dim Zip As New ICSharpCode.SharpZipLib.Zip.FastZip
        Zip.CreateZip(ZipFileName, fPath, False, fName & ".txt", "")
        File.Delete(FileName)
        Return ZipFileName
    End Function

    ''' <summary>
    ''' Switches the connection's current database to SINGLE_USER or MULTI_USER. Any "]" in the name
    ''' is doubled so the name stays inside its brackets. It returns True on success, and False
    ''' after logging any error, including a timeout after 5 seconds.
    ''' </summary>
    Private Function DbSetExclusive(ByVal DatabaseName As String, ByVal Value As Boolean) As Boolean
        Dim Cmd = pConfig.SqlCommand
        Try
            'Switch Db-Exclusive mode
            Dim sLogTitle As String
            Dim sSql As String
            If Value Then
                sLogTitle = String.Format(My.Resources.Resource.LogSwitchDbToSingleUserMode, DatabaseName)
                sSql = "ALTER DATABASE [" & DatabaseName.Replace("]", "]]") & "] SET SINGLE_USER"
            Else
                sLogTitle = String.Format(My.Resources.Resource.LogSwitchDbToMultiUserMode, DatabaseName)
                sSql = "ALTER DATABASE [" & DatabaseName.Replace("]", "]]") & "] SET MULTI_USER"
            End If
            pLog.WriteLine(sLogTitle, ILogWriter.LineStyle.Description)
            Cmd.CommandText = sSql
            Cmd.CommandTimeout = 5
            Cmd.Connection.Open()
            Cmd.ExecuteNonQuery()
            pLog.WriteLine(sLogTitle & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True)
            Return True
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Reads the database-level (class 0) extended property SiteID. A missing property returns
    ''' Nothing, which converts to 0. Connection or conversion errors are logged and rethrown as
    ''' UnableFoundSiteIdValue.
    ''' </summary>
    Private Function DbSiteID(ByVal DatabaseName As String) As Integer
        Dim Cmd = pConfig.SqlCommand
        Try
            Cmd.Connection.Open()
            Cmd.Connection.ChangeDatabase(DatabaseName)
            Cmd.CommandText = "SELECT Value FROM sys.extended_properties WHERE Class=0 and Name='SiteID'"
            Return Cmd.ExecuteScalar
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Throw New Exception(My.Resources.Resource.UnableFoundSiteIdValue)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
    End Function

    ''' <summary>
    ''' Looks up the database's CheckSumVersion property and runs the matching
    ''' spCheckSum_&lt;version&gt; procedure for the site. The result comes back as a three-line
    ''' block: version, value, and a rule of equals signs as long as the value line. For example, a
    ''' 7-character value gives a 22-character rule, since "CheckSumValue: " is 15 characters.
    ''' Silent only turns off logging.
    ''' </summary>
    Private Function DbCheckSum(ByVal DatabaseName As String, ByVal SiteID As Integer, ByVal Silent As Boolean) As String
        Dim LogLine As Integer
        If Not Silent Then
            LogLine = pLog.WriteLine(My.Resources.Resource.CheckSumCalculation & vbTab, ILogWriter.LineStyle.Description)
        End If
        Dim Cmd = pConfig.SqlCommand
        Try
            Cmd.Connection.Open()
            Cmd.Connection.ChangeDatabase(DatabaseName)

            Cmd.CommandText = "SELECT Value FROM sys.extended_properties WHERE Class=0 and Name='CheckSumVersion'"
            Dim CheckSumVersion As Integer = Cmd.ExecuteScalar
            ' A missing property comes back as Nothing and converts to 0, so an absent version is
            ' caught here.
            If CheckSumVersion = 0 Then
                Throw New Exception(String.Format(My.Resources.Resource.CheckSumVersionNotFound, DatabaseName))
            End If
            Cmd.CommandText = "EXECUTE spCheckSum_" & CheckSumVersion & " " & SiteID

            Dim CheckSumValue As String = Cmd.ExecuteScalar
            ' Only for the log: commas become line breaks and underscores become tabs. The
            ' returned value keeps the original string.
            Dim CheckSumList = Replace(CheckSumValue, ",", vbCrLf)
            CheckSumList = Replace(CheckSumList, "_", vbTab)
            If Not Silent Then
                pLog.WriteLine("OK", ILogWriter.LineStyle.Description, LogLine)
                pLog.WriteLine(CheckSumList, ILogWriter.LineStyle.Proggress)
            End If
            Return "CheckSumVersion: " & CheckSumVersion & vbCrLf & _
                "CheckSumValue: " & CheckSumValue & vbCrLf & _
                StrDup(Len(CheckSumValue) + 15, "=")
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Throw New Exception(My.Resources.Resource.CheckSumCalculationError)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
    End Function

#End Region

#Region "Sending Batches"

    ''' <summary>
    ''' Built on first access, pointed at ProjectService.asmx on the configured web server and then
    ''' cached. Every request carries a WS-Security username token with a hashed password, and a
    ''' UsernameOverTransport policy is applied.
    ''' </summary>
    Public ReadOnly Property ProjectService() As ProjectServiceWse
        Get
            If pPS Is Nothing Then
                pPS = New ProjectServiceWse
                With pPS
                    .Url = "http://" & pConfig.WebServer & "/Xml/ProjectService.asmx"
                    'Set Up Authentification
                    Dim username As New Microsoft.Web.Services3.Security.Tokens.UsernameToken("SERVICE_USER_PLACEHOLDER", "SERVICE_PASSWORD_PLACEHOLDER", Microsoft.Web.Services3.Security.Tokens.PasswordOption.SendHashed)

                    'Set the credentials
                    .SetClientCredential(Of Microsoft.Web.Services3.Security.Tokens.UsernameToken)(username)

                    'Require WS-Security UsernameToken for all SOAP requests
                    Dim policy As New Microsoft.Web.Services3.Design.Policy()
                    policy.Assertions.Add(New Microsoft.Web.Services3.Design.UsernameOverTransportAssertion())
                    .SetPolicy(policy)
                End With
            End If
            Return pPS
        End Get
    End Property

    ''' <summary>
    ''' Created once around ProjectService, the form and the log. Because it is shared,
    ''' SendDataBatches clears its queue before each run.
    ''' </summary>
    Public ReadOnly Property Uploader() As Uploader
        Get
            If pU Is Nothing Then
                pU = New Uploader(ProjectService, pParentForm, pLog)
            End If
            Return pU
        End Get
    End Property

    ''' <summary>
    ''' Collects batch zip names either from the user or from unsent rows in rep.databatches of
    ''' DbName. It registers each file with the project service, queues it for upload, and then
    ''' uploads directly or hands the job to the form. DatabaseName is only the prefix used in file
    ''' names, and in manual mode it is replaced by the dialog's choice.
    ''' </summary>
    Public Sub SendDataBatches(ByVal DatabaseName As String, ByVal DbName As String, ByVal Manual As Boolean, ByVal caller As Plugin)
        'Generate List of batches, which must be uploaded to server
        Dim BatchNumber As Integer
        Dim files As New List(Of String)
        Dim Uid As Integer
        Dim DirectoryPath As String
        pLog.WriteLine(My.Resources.Resource.SendRepplicationNodeTitle, ILogWriter.LineStyle.Title)
        If Manual Then
            pLog.WriteLine(My.Resources.Resource.LogFileListManualSelection, ILogWriter.LineStyle.Description)
            Dim ClientSiteSelector As New frmSendBatch
            Dim sClientSiteName As String = ""

            ClientSiteSelector.UrlString = "http://" & pConfig.WebServer & "/xml/install.aspx?id={0}&pwd={1}&PM=" & pConfig.ApiVersion
            ClientSiteSelector.btnOK.Enabled = False
            If ClientSiteSelector.ShowDialog(pParentForm) = Windows.Forms.DialogResult.OK Then
                sClientSiteName = ClientSiteSelector.txtClientName.Text & " - " & ClientSiteSelector.txtSiteName.Text
                ' The text is converted to Integer implicitly, so a non-numeric id throws here.
                Uid = ClientSiteSelector.TxtID.Text
                DatabaseName = ClientSiteSelector.cbxDatabase.Text
            End If
            ClientSiteSelector = Nothing
            ' The name is filled only when the dialog returns OK, so a cancelled dialog ends the
            ' send.
            If sClientSiteName = "" Then
                Exit Sub
            Else
                Dim FDiag As New OpenFileDialog
                'Preparing file selection dialog
                FDiag.InitialDirectory = pConfig.BatchesPath
                ' The filter reads "description|pattern", and the four "?" stand for the batch
                ' number: database Sales and site 42 match Sales_0042_????.zip.
                FDiag.Filter = sClientSiteName & "|" & DatabaseName & "_" & Uid.ToString("0000") & "_????.zip"
                FDiag.Multiselect = True
                If FDiag.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The folder of the first selected file is used for every selected file.
                    DirectoryPath = Path.GetDirectoryName(FDiag.FileNames(0))
                    For Each i In FDiag.FileNames
                        files.Add(Path.GetFileName(i))
                    Next
                Else
                    Exit Sub
                End If
                FDiag = Nothing
                pLog.WriteLine(My.Resources.Resource.LogFileListManualSelection & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True)
            End If
        Else
            DirectoryPath = pConfig.BatchesPath
            pLog.WriteLine(My.Resources.Resource.LogFileListPreparing, ILogWriter.LineStyle.Description)
            Dim Cmd As SqlCommand
            Dim Reader As SqlDataReader
            Cmd = pConfig.SqlCommand
            Try
                Cmd.Connection = pConfig.SqlConnection
                Cmd.Connection.Open()
                Cmd.Connection.ChangeDatabase(DbName)
                Cmd.CommandText = "SELECT Value FROM sys.extended_properties WHERE Class=0 and Name='SiteID'"
                Uid = Cmd.ExecuteScalar
                ' Batches recorded with zero size are stamped as sent without an upload, so they
                ' never appear in the list below.
                Cmd.CommandText = "UPDATE rep.databatches SET SendDate=getdate() WHERE Size=0 AND SendDate is null"
                Cmd.ExecuteNonQuery()
                Cmd.CommandText = "SELECT BatchNumber FROM rep.databatches WHERE SendDate is null ORDER BY BatchNumber ASC"
                Reader = Cmd.ExecuteReader
                While Reader.Read
                    BatchNumber = Reader.GetValue(0)
                    ' Rebuilds the file name CreateDataBatch gave the zip, so batch 8 of site 42
                    ' becomes Sales_0042_0008.zip; the batches are queued in ascending order.
                    files.Add(String.Format("{0}_{1:0000}_{2:0000}.zip", DatabaseName, Uid, BatchNumber))
                End While
            Catch ex As Exception
                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Finally
                Cmd.Connection.Close()
            End Try
            Cmd = Nothing
            pLog.WriteLine(My.Resources.Resource.LogFileListPreparing & vbTab & "OK", ILogWriter.LineStyle.Title)
        End If
        For Each zFile In files
            pLog.WriteLine(zFile, ILogWriter.LineStyle.Proggress)
        Next
        pLog.WriteLine("", ILogWriter.LineStyle.Description)
        '
        'Register batch files at the service and prepare them for upload
        Try
            Uploader.UploadInfos.Clear()
            ' A one-element array is reused, so NewFiles registers one file per call.
            Dim FileInfos(0) As Dalroria.FileInfo
            Dim id As Integer = 0
            For Each BatchName In files
                Dim bFullPath As String = DirectoryPath & "\" & BatchName
                BatchName = Path.GetFileNameWithoutExtension(BatchName)
                Dim upInfo As New UploadInfo
                upInfo.SourceFile = bFullPath
                upInfo.SourceFileType = "zip"
                upInfo.FileName = BatchName & ".zip"
                upInfo.FileNameUID = Guid.NewGuid
                FileInfos(0) = New Dalroria.FileInfo
                ' Parts 0 to 2 are the database, site and batch: Sales_0042_0008 becomes file
                ' Sales_0008 in path Site_0042 of storage DATA_Sales.
                Dim p() As String = BatchName.Split("_")
                With FileInfos(0)
                    .FileName = p(0) & "_" & p(2)
                    .FilePath = "Site_" & p(1)
                    .StorageName = "DATA_" & p(0)
                    .ApplicationCode = ""
                    .ApplicationVersion = ""
                    .Description = ""
                    .FileNameUID = upInfo.FileNameUID
                End With
                ProjectService.NewFiles(FileInfos)
                ' Copies back whatever UID the entry holds after the call, so the upload uses the
                ' same id the registration used.
                upInfo.FileNameUID = FileInfos(0).FileNameUID
                Uploader.UploadInfos.Add(upInfo)
                id += 1
            Next
        Catch ex As Exception
            ' A failure stops registering the remaining files, and the whole inner-exception chain
            ' is logged. Files queued before the failure are still uploaded below.
            Do While Not ex Is Nothing
                pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                ex = ex.InnerException
            Loop
        End Try
        pLog.WriteLine("Uploading files:", ILogWriter.LineStyle.Description)
        pLog.WriteLine("", ILogWriter.LineStyle.Description)
        'Starting Actions
        If pParentForm Is Nothing Then
            ' Without a form, the upload runs synchronously and then each uploaded file is
            ' confirmed in DbName by its zip name.
            Uploader.Start(Nothing)
            For Each upInfo In Uploader.UploadInfos
                If upInfo.Uploaded Then
                    ConfirmBatch(upInfo.FileName, DbName)
                End If
            Next
        Else
            If Manual Then
                ' With a form, the upload runs through the form's background runner, with separate
                ' job keys for manual and automatic sends.
                pParentForm.RunBackgroundProces(Uploader, caller, "manualupload")
            Else
                pParentForm.RunBackgroundProces(Uploader, caller, "uploadfiles")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the batch number from the third underscore-separated part of the file name, so
    ''' Sales_0042_0008.zip marks batch 8. It stamps that batch's SendDate in CurrentDb. A malformed
    ''' name or a database error is only logged.
    ''' </summary>
    Public Sub ConfirmBatch(ByVal FileName As String, ByVal CurrentDb As String)
        Dim Parts() As String = Path.GetFileNameWithoutExtension(FileName).Split("_")
        'This file was uploaded we can set date in current database
        Dim Cmd As SqlCommand
        Cmd = pConfig.SqlCommand
        Try
            Cmd.Connection = pConfig.SqlConnection
            Cmd.Connection.Open()
            Cmd.Connection.ChangeDatabase(CurrentDb)
            Cmd.CommandText = "UPDATE rep.databatches SET SendDate=GEtDATE() WHERE BatchNumber=" & CInt(Parts(2))
            Cmd.ExecuteNonQuery()
        Catch ex As Exception
            pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        Finally
            Cmd.Connection.Close()
        End Try
        Cmd = Nothing
    End Sub

#End Region

End Class
