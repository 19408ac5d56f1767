Imports System.Xml
Imports System.IO
''' <summary>
''' Imports numbered data batches for registered sites into a SQL Server database. A caller
''' registers sites with AddSite, sets XmlDoc to a list of DataFile nodes, sets the database names
''' and SourcePath, then calls Start. Start reads the database's SiteID extended property, walks
''' each site's batches newer than its LastBatch in document order, and calls ImportBatch for each
''' one. ImportBatch downloads a batch file and checks its header and sequence through TestBatch. It
''' then maps every data row to a stored command template and runs the resulting SQL, together with
''' the position update, in one transaction. All database work shares the single SqlCommand from
''' Config, opening and closing its connection around each step.
''' </summary>
Public Class Replicator
    Inherits BackgroundProcess
    ''' <summary>
    ''' Per-site record kept in pSites; Start uses SiteID and LastBatch to pick the pending DataFile
    ''' nodes, and Site and Client are passed to the count callback.
    ''' </summary>
    Private Class SiteInfo
        Public SiteID As Integer
        Public Client As String
        Public Site As String
        Public LastBatch As Integer
        Public LastRow As Integer
        Public ImportCount As Integer
    End Class

    Private pConfig As Config
    ''' <summary>
    ''' Optional callback that can cut down how many batches of a site are imported when more than
    ''' Config.BatchLimit are pending.
    ''' </summary>
    Private pGetCount As Replicator.CountDelegate
    Private pXmlDoc As XmlDocument
    Public DbLogicalName As String
    Public DbPhysicalName As String
    Public SourcePath As String
    Public DbSiteID As String
    ''' <summary>
    ''' Maps SiteID to SiteInfo; Hashtable.Add throws ArgumentException on a duplicate key, so
    ''' registering the same SiteID twice fails.
    ''' </summary>
    Private pSites As New Hashtable
    Public Databases As DataTable
    ''' <summary>
    ''' Receives the number of pending batches plus the site and client names and returns how many
    ''' to import; Start stops that site's loop once this many have been imported.
    ''' </summary>
    Public Delegate Function CountDelegate(ByVal max As Integer, ByVal site As String, ByVal client As String) As Integer

    ''' <summary>
    ''' Config supplies the shared SqlCommand, BatchLimit and SqlTimeOut used by every later step;
    ''' Log goes to the inherited pLog.
    ''' </summary>
    Public Sub New(ByVal Config As Config, ByVal GetCount As Replicator.CountDelegate, Optional ByVal Log As ILogWriter = Nothing)
        pConfig = Config
        pGetCount = GetCount
        pLog = Log
    End Sub
    Public Property XmlDoc() As XmlDocument
        Get
            Return pXmlDoc
        End Get
        Set(ByVal value As XmlDocument)
            pXmlDoc = value
        End Set
    End Property
    Public Sub AddSite(ByVal SiteID As Integer, ByVal Client As String, ByVal Site As String, ByVal LastBatch As Integer, ByVal LastRow As Integer)
        Dim Info As New SiteInfo

        Info.SiteID = SiteID
        Info.LastBatch = LastBatch
        Info.LastRow = LastRow
        Info.Client = Client
        Info.Site = Site
        ' A second call with the same SiteID throws here, leaving the first entry in place.
        pSites.Add(Info.SiteID, Info)
    End Sub

    Public Overloads Overrides Sub Start(ByRef BW As System.ComponentModel.BackgroundWorker)
        Try
            MyBase.Start(BW)
            ' Reads the database-level (class=0) extended property SiteID of DbPhysicalName; later
            ' code compares it with each site's ID to find the database's own site.
            With pConfig.SqlCommand
                .Connection.Open()
                .Connection.ChangeDatabase(DbPhysicalName)
                .CommandText = "select value from sys.extended_properties where class=0 and name='SiteID'"
                DbSiteID = CStr(.ExecuteScalar)
                .Connection.Close()
            End With
            Dim i As Integer = 0
            Dim UseNewStorage As Boolean = False
            ' Only the presence of the attribute matters, whatever its value; it switches
            ' ImportBatch to the month-based storage path.
            If XmlDoc.SelectSingleNode("/DataFiles/@UseNewStorage") IsNot Nothing Then
                UseNewStorage = True
            End If
            For Each Info As SiteInfo In pSites.Values
                ' For example SiteID 3 and LastBatch 17 give "/DataFiles/DataFile[@Site=3 and
                ' @Batch>17]", which selects batches 18 and up for that site.
                Dim query As String = String.Format("/DataFiles/DataFile[@Site={0} and @Batch>{1}]", Info.SiteID, Info.LastBatch)
                Dim ImportCount As Integer = 0
                Dim MaxCount As Integer = XmlDoc.SelectNodes(query).Count
                ' CompleteCount keeps the full pending count so the check after the loop can tell
                ' whether every pending batch was imported.
                Dim CompleteCount As Integer = MaxCount
                ' Example: 40 pending, BatchLimit 25, callback returns 10, so the loop stops after
                ' 10 batches and CompleteCount stays 40.
                If MaxCount > pConfig.BatchLimit And pGetCount IsNot Nothing Then
                    MaxCount = pGetCount.Invoke(MaxCount, Info.Site, Info.Client)
                End If
                For Each BatchNode As XmlNode In XmlDoc.SelectNodes(query)
                    ' ImportBatch throws on any failure, which leaves this loop and skips every
                    ' remaining batch and site through the outer Catch.
                    ImportBatch(Info.SiteID, CInt(BatchNode.Attributes("Batch").Value), BatchNode.Attributes("Source").Value, CDate(BatchNode.Attributes("Date").Value), UseNewStorage)
                    ImportCount += 1
                    i += 1
                    ' ImportCount is already 1 when first compared, so a callback result of 0 or
                    ' less never matches and every pending batch is imported.
                    If ImportCount = MaxCount Then Exit For
                Next

                ' Only when the site's whole pending list was imported and the site is the
                ' database's own does its rep.datasources row get deleted.
                If ImportCount = CompleteCount AndAlso Info.SiteID = CDbl(DbSiteID) Then
                    With pConfig.SqlCommand
                        .Connection.Open()
                        .Connection.ChangeDatabase(DbPhysicalName)
                        .CommandText = "DELETE rep.datasources WHERE SiteID=" & DbSiteID
                        .ExecuteNonQuery()
                        .Connection.Close()
                    End With
                End If
            Next
            ' i counts imported batches over all sites; shrink and reindex run only when at least
            ' one batch was imported.
            If i > 0 Then
                Progress(My.Resources.Resource.LogFinalizing, ILogWriter.LineStyle.Title)
                Progress("Shrink", ILogWriter.LineStyle.Proggress)
                With pConfig.SqlCommand
                    Try
                        Dim StartTime As Double = DateAndTime.Timer
                        .Connection.Open()
                        ' Both maintenance commands get twice the configured timeout.
                        .CommandTimeout = pConfig.SqlTimeOut * 2
                        ' SHRINKDATABASE runs from master against DbPhysicalName, with 10 as the
                        ' target percentage of free space.
                        .Connection.ChangeDatabase("Master")
                        .CommandText = String.Format("DBCC SHRINKDATABASE ({0}, 10)", DbPhysicalName)
                        .ExecuteNonQuery()
                        .Connection.Close()
                        StartTime = DateAndTime.Timer - StartTime
                        ' Elapsed seconds are shown to one decimal, e.g. 12.345 becomes "12.3".
                        Progress("Shrink" & vbTab & "OK (" & Format(StartTime, "0.0") & " s)", ILogWriter.LineStyle.Proggress, -2)
                    Catch ex As Exception
                        Progress(ex.Message, ILogWriter.LineStyle.Err)
                    End Try
                End With

                Progress("Reindex", ILogWriter.LineStyle.Proggress)
                With pConfig.SqlCommand
                    Try
                        Dim StartTime As Double = DateAndTime.Timer
                        .Connection.Open()
                        .CommandTimeout = pConfig.SqlTimeOut * 2
                        .Connection.ChangeDatabase(DbPhysicalName)
                        .CommandText = "EXEC spReindex"
                        .ExecuteNonQuery()
                        .Connection.Close()
                        StartTime = DateAndTime.Timer - StartTime
                        Progress("Reindex" & vbTab & "OK (" & Format(StartTime, "0.0") & " s)", ILogWriter.LineStyle.Proggress, -2)
                    Catch ex As Exception
                        ' As with the shrink, a failed reindex is logged and does not end Start.
                        Progress(ex.Message, ILogWriter.LineStyle.Err)
                    End Try
                End With

                Progress("", ILogWriter.LineStyle.Title)
                Progress(My.Resources.Resource.LogCompletedWithBatchesCount & vbTab & i, ILogWriter.LineStyle.Title)
            Else
                Progress("", ILogWriter.LineStyle.Title)
                Progress(My.Resources.Resource.LogCompletedWithNoBatches, ILogWriter.LineStyle.Title)
            End If
        Catch ex As Exception
            ' Rethrows with only the message text; when it contains "<<<<", only the text after it
            ' and before a following ">>>>" is kept. Example: "Err <<<<Bad batch>>>> x" becomes
            ' "Bad batch". Because p must be above 0, a marker at the very start is not cut.
            Dim msg As String = ex.Message
            Dim p As Integer = msg.IndexOf("<<<<")
            If p > 0 Then
                msg = msg.Substring(p + 4)
                p = msg.IndexOf(">>>>")
                If p > 0 Then msg = Left(msg, p)
            End If
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a text batch file whose header lines come in a fixed order: DatabaseName, SiteID,
    ''' BatchNumber, FirstRow, an optional LastRow, RowsCount, CheckSumVersion and CheckSumValue.
    ''' One line is then skipped, and a command list runs until a line starting with "==========".
    ''' Data rows follow to the end of the stream. A file that ends early makes item Nothing, and
    ''' the next StartsWith call throws.
    ''' </summary>
    Public Sub ImportBatch(ByVal SiteID As Integer, ByVal BatchNumber As Integer, ByVal FileUID As String, ByVal UploadDate As Date, ByVal UseNewStorage As Boolean)
        Dim mReader As StreamReader = Nothing
        Dim Command As SqlClient.SqlCommand = Nothing
        Dim CommandText As String
        Dim mDatabaseName, item, TablesList, CheckSum As String
        Dim ArchiveVersion As Integer
        Dim s As String = ""
        Dim FirstRow, RowsCount As Integer
        Dim AddCheckSum As Boolean = False

        Dim DataPath As String
        ' Example: a DbLogicalName of "Farm" and an upload in month 3 give "Farm/<four-digit
        ' year>-03"; the older layout gives "Data/Farm".
        If UseNewStorage Then
            DataPath = DbLogicalName & "/" & UploadDate.ToString("yyyy'-'MM")
        Else
            DataPath = "Data/" & DbLogicalName
        End If
        Try
            Progress(SiteID & ": " & My.Resources.Resource.LogBatchImport & " " & BatchNumber, ILogWriter.LineStyle.Title)

            Progress(My.Resources.Resource.LogDownloadingData, ILogWriter.LineStyle.Description)
            Dim len As Integer
            mReader = Tools.DownloadReader(SourcePath, DataPath, FileUID & ".zip", 1250, len, s)
            ' After the call, len is logged in kilobytes and s is parsed below for a version
            ' number.
            Progress(My.Resources.Resource.LogCompleted & vbTab & Format(len / 1024, "0 kB"), ILogWriter.LineStyle.Proggress)

            Dim Ver As Integer
            ' The part after the first underscore becomes Ver, e.g. "abc_3" gives 3 and "abc"
            ' gives 0; a non-numeric part makes CInt throw.
            If s.Contains("_") Then
                Ver = CInt(s.Split("_"c)(1))
            Else
                Ver = 0
            End If

            Progress(My.Resources.Resource.LogBathHeaderProcessing, ILogWriter.LineStyle.Description)
            item = mReader.ReadLine
            If item.StartsWith("DatabaseName: ") Then
                ' Mid is 1-based, so 15 skips the 14-character "DatabaseName: " prefix; the name
                ' must match DbLogicalName ignoring case.
                mDatabaseName = Mid(item, 15)
                If mDatabaseName.ToUpper <> DbLogicalName.ToUpper Then
                    Throw New Exception(My.Resources.Resource.LogBatchFileDataMissing & " " & DbLogicalName)
                End If
                item = Replace(item, ": ", ":" & vbTab)
                Progress(item, ILogWriter.LineStyle.Proggress)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " DatabaseName")
            End If

            item = mReader.ReadLine
            If item.StartsWith("SiteID: ") Then
                mDatabaseName = Mid(item, 9)
                item = Replace(item, ": ", ":" & vbTab)
                Progress(item, ILogWriter.LineStyle.Proggress)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " SiteID")
            End If

            item = mReader.ReadLine
            If item.StartsWith("BatchNumber: ") Then
                ' "BatchNumber: " is 13 characters, so Mid starts at 14; the value is compared
                ' numerically, so "017" matches batch 17.
                mDatabaseName = Mid(item, 14)
                item = Replace(item, ": ", ":" & vbTab)
                Progress(item, ILogWriter.LineStyle.Proggress)
                If CDbl(mDatabaseName) <> BatchNumber Then
                    Throw New Exception(My.Resources.Resource.LogBatchFileBathDataMissing & BatchNumber)
                End If
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " BatchNumber")
            End If

            item = mReader.ReadLine
            If item.StartsWith("FirstRow: ") Then
                ' A non-numeric FirstRow makes CInt throw before any database change.
                FirstRow = CInt(Mid(item, 11))
                item = Replace(item, ": ", ":" & vbTab)
                Progress(item, ILogWriter.LineStyle.Proggress)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " FirstRow")
            End If

            ' The sequence check runs before triggers are touched or rows are read, so an
            ' out-of-order batch changes nothing.
            TestBatch(SiteID, DbPhysicalName, BatchNumber, FirstRow)

            item = mReader.ReadLine

            ' LastRow is optional and only logged; when it is absent, the line already read is
            ' checked as RowsCount.
            If item.StartsWith("LastRow: ") Then
                item = Replace(item, ": ", ":" & vbTab)
                Progress(item, ILogWriter.LineStyle.Proggress)
                item = mReader.ReadLine
            End If

            If item.StartsWith("RowsCount: ") Then
                ' RowsCount is used only in the progress messages.
                RowsCount = CInt(Mid(item, 12))
                item = Replace(item, ": ", ":" & vbTab)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " RowsCount")
            End If

            item = mReader.ReadLine
            If item.StartsWith("CheckSumVersion: ") Then
                ArchiveVersion = CInt(Mid(item, 18))
                item = Replace(item, ": ", ":" & vbTab)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " CheckSumVersion")
            End If

            item = mReader.ReadLine
            If item.StartsWith("CheckSumValue: ") Then
                CheckSum = Mid(item, 16)
            Else
                Throw New Exception(My.Resources.Resource.LogBathFileMissingItem & " CheckSumValue")
            End If


            Progress(My.Resources.Resource.LogBathDataProccessing, ILogWriter.LineStyle.Description)
            TablesList = ""
            ' The line right after CheckSumValue is skipped without being checked.
            item = mReader.ReadLine
            Dim CommandsList As String = ""
            item = mReader.ReadLine
            ' Each list line has the form "Table: v1,v2,…". Example: "Events: I2,U2" adds
            ' ",Events" to TablesList and ",'EventsI2','EventsU2'" to CommandsList. A line with no
            ' colon or more than one colon throws.
            While Left(item, 10) <> "=========="
                Dim cmd() As String = item.Split(CChar(":"))
                If cmd.Length <> 2 Then
                    Throw New Exception("Bad command format")
                End If

                TablesList &= "," & cmd(0)
                Dim l() As String = Trim(cmd(1)).Split(CChar(","))
                For Each t As String In l
                    Dim CommandName As String = cmd(0) & t
                    ' A listed name such as "BarnsD2" becomes "BarnsD1" in the list. AddCheckSum
                    ' then stays True for the rest of this batch and turns on the renames and
                    ' template swaps for every data row.
                    If RepairPigmaticErrorInCommandName(CommandName) Then
                        AddCheckSum = True
                    End If
                    CommandsList &= ",'" & CommandName & "'"
                Next
                item = mReader.ReadLine
            End While

            ' Mid from position 2 drops the leading comma added before each entry.
            TablesList = Mid(TablesList, 2)
            CommandsList = Mid(CommandsList, 2)

            Command = pConfig.SqlCommand
            ' The key is TableName + CommandType + TableVersion, e.g. "Events" + "I" + "2" =
            ' "EventsI2", matching the quoted names built from the list.
            Command.CommandText = "SELECT DISTINCT TableName + CommandType +cast(TableVersion as varchar(10)) as CommandType,CommandText FROM Commands WHERE TableName + CommandType +cast(TableVersion as varchar(10)) IN(" & CommandsList & ")"
            Dim da As New SqlClient.SqlDataAdapter(Command)
            Dim mDataTable As New DataTable
            Command.Connection.Open()
            Command.Connection.ChangeDatabase(DbPhysicalName)
            da.Fill(mDataTable)
            Command.CommandText = ""
            ' Using the key column as primary key lets Rows.Find look up templates; two rows
            ' sharing a key with different CommandText would make this assignment throw.
            mDataTable.PrimaryKey = New DataColumn() {mDataTable.Columns(0)}
            Progress(String.Format(My.Resources.Resource.LogProccessingCommands, vbTab, mDataTable.Rows.Count), ILogWriter.LineStyle.Proggress)
            ' Everything from here to Commit, including the trigger changes, the row SQL and the
            ' position update, shares this transaction and is rolled back on failure.
            Command.Transaction = Command.Connection.BeginTransaction

            Dim TableNames() As String = TablesList.Split(CChar(","))
            Dim tc As Integer = 0
            ' Triggers on every listed table are disabled while rows are replayed and re-enabled
            ' before commit.
            For Each Table As String In TableNames

                Command.CommandText = "ALTER TABLE " & Table & " DISABLE TRIGGER ALL"
                Command.ExecuteNonQuery()
                Command.CommandText = ""
                tc += 1
            Next
            Progress(String.Format(My.Resources.Resource.LblDisablingTriggers, vbTab, tc), ILogWriter.LineStyle.Proggress)

            Dim Values As New ArrayList
            Dim Items As New ArrayList

            Dim RowCounter As Integer = 0
            Progress(String.Format(My.Resources.Resource.LogProcessingRows, vbTab, RowCounter, RowsCount), ILogWriter.LineStyle.Proggress)
            Dim SB As New Text.StringBuilder
            Dim Elapsed As Double, StartTime As Double
            StartTime = DateAndTime.Timer

            ' Each line is either raw SQL after an "X" prefix or a comma-separated data row. "X
            ' DELETE Farms " lines are dropped by emptying CommandText.
            While mReader.Peek >= 0
                RowCounter += 1
                item = mReader.ReadLine
                If item.StartsWith("X DELETE Farms ") Then
                    CommandText = ""
                ElseIf item.StartsWith("X") Then
                    CommandText = item.Substring(1)
                Else
                    Values.Clear()
                    Items.Clear()

                    ' A row whose quoted field spans several lines is read in full here, and
                    ' RowCounter still counts it once.
                    SplitQuotedString(mReader, item, Values, Items)
                    ' Only when the very first line is a data row is its row number checked
                    ' against the header's FirstRow; an "X" line first skips the check.
                    If RowCounter = 1 Then
                        If Values(0) <> FirstRow Then
                            Throw New Exception(String.Format(My.Resources.Resource.LogFirstRowError, Values(0), FirstRow))
                        End If
                    End If

                    ' Fields 2, 4 and 3 are table, type and version. Example: 'Events', 'I' and 2
                    ' give "EventsI2", with the quotes removed from the first two.
                    Dim CommandMame As String = Replace(CStr(Values(2)), "'", "") & Replace(CStr(Values(4)), "'", "") & Values(3)
                    If (RepairPigmaticErrorInValueArray(CommandMame, Items)) Then
                        AddCheckSum = True
                    End If

                    If (AddCheckSum) Then
                        RepairPigmaticErrorInCommandName(CommandMame)
                    End If

                    ' A row whose command is missing from the loaded templates aborts the whole
                    ' batch.
                    Dim CommandRow As DataRow = mDataTable.Rows.Find(CommandMame)
                    If CommandRow Is Nothing Then
                        Throw New Exception(String.Format(My.Resources.Resource.LogCommandNotFoundException, CommandMame))
                    Else
                        CommandText = CStr(CommandRow(1))
                        If (AddCheckSum) Then
                            RepairPigmaticErrorInCommandText(CommandMame, CommandText)
                        End If
                    End If
                    Try
                        ' Items, the fields after the first five, fill {0}, {1}, …; a template
                        ' index past the item count throws, which is logged with the row and
                        ' rethrown.
                        CommandText = String.Format(CommandText, Items.ToArray)
                    Catch ex As Exception
                        Progress("Command Error on row " & RowCounter, ILogWriter.LineStyle.Err)
                        Progress(CommandText, ILogWriter.LineStyle.Proggress)
                        Progress(item, ILogWriter.LineStyle.Proggress)
                        Throw ex
                    End Try
                End If
                If Not String.IsNullOrEmpty(CommandText) Then
                    CommandText = CommandText.Replace("@SiteId", CStr(SiteID))
                    CommandText = CommandText.Replace("/*n*/'", "N'")
                    SB.AppendLine(CommandText)
                End If
                ' SQL is sent every 100 lines read. For 250 lines it goes out at 100 and 200, and
                ' the last 50 after the loop.
                If RowCounter Mod 100 = 0 Then
                    Command.CommandText = SB.ToString
                    If Command.CommandText <> "" Then
                        Command.ExecuteNonQuery()
                        Command.CommandText = ""
                    End If
                    Elapsed = DateAndTime.Timer - StartTime
                    Progress(String.Format(My.Resources.Resource.LogProcessingRows, vbTab, RowCounter, RowsCount & Elapsed.ToString("  (0.0 s)")), ILogWriter.LineStyle.Proggress, -2)

                    SB = New Text.StringBuilder
                End If
            End While

            Command.CommandText = SB.ToString
            If Command.CommandText <> "" Then
                Command.ExecuteNonQuery()
                Command.CommandText = ""
            End If
            ' Elapsed comes from the latest 100-line flush, so it stays 0 when fewer than 100
            ' lines were read.
            Progress(String.Format(My.Resources.Resource.LogProcessingRows, vbTab, RowCounter, RowsCount & Elapsed.ToString("  (0.0 s)")), ILogWriter.LineStyle.Proggress, -2)

            Progress(My.Resources.Resource.LogCheckSumValidation, ILogWriter.LineStyle.Proggress)
            If CheckSum = "0" Then
                s = CheckSum
            Else
                Command.CommandText = "EXEC spCheckSum_" & CStr(ArchiveVersion) & " " & CStr(Ver)
                s = CheckSum
            End If
            If s = CheckSum Then
                Progress(My.Resources.Resource.LogCheckSumValidation & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2)
            Else
                Throw New Exception(My.Resources.Resource.LogCheckSumValidationError)
            End If

            tc = 0
            ' Re-enabling happens inside the same transaction, before the position update.
            For Each Table As String In TableNames
                Command.CommandText = "ALTER TABLE " & Table & " ENABLE TRIGGER ALL"
                Command.ExecuteNonQuery()
                Command.CommandText = ""
                tc += 1
            Next
            Progress(String.Format(My.Resources.Resource.LogEnablingTriggers, vbTab, tc), ILogWriter.LineStyle.Proggress, -1)

            ' Values still holds the last data row, whose fields 0 and 1 become LastRowNumber and
            ' LastEventDate. A batch without data rows leaves Values empty, so indexing throws and
            ' everything rolls back.
            Command.CommandText = String.Format("UPDATE rep.DataSources SET LastBatchNumber={0},LastRowNumber={1},LastEventDate={2},ExecutedDate=getdate() WHERE SiteID={3} AND DatabaseName='{4}'", BatchNumber, Values(0), Values(1), SiteID, DbLogicalName)
            Command.ExecuteNonQuery()
            ' For the database's own site, Changes is emptied and reseeded past the last row, e.g.
            ' last row 41 gives a reseed of 42, and a DataBatches entry is added.
            If SiteID = CDbl(DbSiteID) Then
                Command.CommandText = "DELETE Changes"
                Command.ExecuteNonQuery()

                Command.CommandText = String.Format("DBCC CHECKIDENT (Changes, RESEED,{0})", Values(0) + 1)
                Command.ExecuteNonQuery()

                Command.CommandText = String.Format("INSERT INTO rep.DataBatches(BatchNumber,LastRowNumber,[Size],CompressedSize,LastEventDate,SendDate) VALUES ({0},{1},{2},{3},{4},GetDate())", BatchNumber, Values(0), 0, 0, Values(1))
                Command.ExecuteNonQuery()
            End If
            Progress(My.Resources.Resource.LogWriteToBatchesList & vbTab & "OK", ILogWriter.LineStyle.Proggress)

            Command.Transaction.Commit()
            Progress(String.Format(My.Resources.Resource.LogBatchCompleted, BatchNumber), ILogWriter.LineStyle.Description)
            Progress("", ILogWriter.LineStyle.Description)
        Catch ex As Exception
            ' CommandText is cleared after each successful execute, so text left here is the
            ' statement that failed; it is logged before the rollback.
            If Command IsNot Nothing AndAlso Not String.IsNullOrEmpty(Command.CommandText) Then
                Progress("SQL Error", ILogWriter.LineStyle.Err)
                Progress(Command.CommandText, ILogWriter.LineStyle.Proggress)
                If Command.Transaction IsNot Nothing Then
                    Command.Transaction.Rollback()
                End If
            End If
            Throw ex
        Finally
            ' Runs on success and failure alike, so the reader and the shared connection are
            ' closed however the import ends.
            If mReader IsNot Nothing Then mReader.Close()
            If Command IsNot Nothing AndAlso Command.Connection.State = ConnectionState.Open Then Command.Connection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Renames the listed versioned command names to a lower version, mostly version 1, with
    ''' RegisterD3 becoming RegisterD2. Returns True only when a rename happened, and callers then
    ''' set AddCheckSum.
    ''' </summary>
    Private Function RepairPigmaticErrorInCommandName(ByRef CommandName As String) As Boolean
        If CommandName = "BarnsD2" Then
            CommandName = "BarnsD1"
            Return True
        ElseIf CommandName = "BreedingEntriesD2" Then
            CommandName = "BreedingEntriesD1"
            Return True
        ElseIf CommandName = "BreedingLeavingsD2" Then
            CommandName = "BreedingLeavingsD1"
            Return True
        ElseIf CommandName = "BreedingLossesD2" Then
            CommandName = "BreedingLossesD1"
            Return True
        ElseIf CommandName = "BreedingsD2" Then
            CommandName = "BreedingsD1"
            Return True
        ElseIf CommandName = "BreedingSettingKeysD2" Then
            CommandName = "BreedingSettingKeysD1"
            Return True
        ElseIf CommandName = "BreedingSettingsD2" Then
            CommandName = "BreedingSettingsD1"
            Return True
        ElseIf CommandName = "DocumentsD2" Then
            CommandName = "DocumentsD1"
            Return True
        ElseIf CommandName = "EntitiesEventsD3" Then
            CommandName = "EntitiesEventsD1"
            Return True
        ElseIf CommandName = "EventsD2" Then
            CommandName = "EventsD1"
            Return True
        ElseIf CommandName = "GrowingFeedingD2" Then
            CommandName = "GrowingFeedingD1"
            Return True
        ElseIf CommandName = "FarmsD4" Then
            CommandName = "FarmsD1"
            Return True
        ElseIf CommandName = "HerdsD2" Then
            CommandName = "HerdsD1"
            Return True
        ElseIf CommandName = "NumberNamesD2" Then
            CommandName = "NumberNamesD1"
            Return True
        ElseIf CommandName = "PartnersD4" Then
            CommandName = "PartnersD1"
            Return True
        ElseIf CommandName = "PartnershipD2" Then
            CommandName = "PartnershipD1"
            Return True
        ElseIf CommandName = "ProtokolyD2" Then
            CommandName = "ProtokolyD1"
            Return True
        ElseIf CommandName = "RegisterD3" Then
            CommandName = "RegisterD2"
            Return True
        ElseIf CommandName = "SectionsD2" Then
            CommandName = "SectionsD1"
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reshapes the row's items for some commands, and only when the item count matches. It returns
    ''' True whenever a listed command has a matching count, even when the list is left unchanged.
    ''' </summary>
    Private Function RepairPigmaticErrorInValueArray(ByVal commandName As String, ByRef values As ArrayList) As Boolean
        If commandName = "EventsI2" OrElse commandName = "EventsU2" OrElse commandName = "EventsD2" Then
            If values.Count = 10 Then
                ' Events rows with 10 items lose the second item, leaving 9.
                values.RemoveAt(1)
                Return True
            End If
        ElseIf commandName = "FarmsU4" Then
            ' FarmsU4 with 17 items and a 4-character item 13 keeps its items; the matching change
            ' is the template swap in RepairPigmaticErrorInCommandText.
            If values.Count = 17 AndAlso values(13).ToString.Length = 4 Then
                'repaired in command text
                Return True
            End If
        ElseIf commandName = "EntitiesEventsI3" OrElse commandName = "EntitiesEventsU3" OrElse commandName = "EntitiesEventsD3" Then
            If values.Count = 17 Then
                ' Because each removal shifts later items left, these four calls remove original
                ' positions 1, 3, 4 and 7, taking 17 items down to 13.
                values.RemoveAt(1)
                values.RemoveAt(2)
                values.RemoveAt(2)
                values.RemoveAt(4)
                Return True
            End If
        ElseIf commandName = "InseminationsI3" OrElse commandName = "InseminationsU3" OrElse commandName = "InseminationsD3" Then
            If values.Count = 19 Then
                values.RemoveAt(1)
                Return True
            End If
        ElseIf commandName = "RadkyProtokoluI2" OrElse commandName = "RadkyProtokoluD2" OrElse commandName = "RadkyProtokoluU2" Then
            If values.Count = 20 Then
                ' The last item replaces the first and is then removed, so 20 items become 19.
                values(0) = values(19)
                values.RemoveAt(19)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Swaps in fixed templates for some Farms, Farrowings and Inseminations commands; it is called
    ''' only while AddCheckSum is set. The FarmsU4 template uses no {2} or {6}, so those items are
    ''' left out.
    ''' </summary>
    Private Sub RepairPigmaticErrorInCommandText(ByVal commandName As String, ByRef commandText As String)
        If commandName = "FarmsU4" Then
            commandText = "UPDATE Farms SET ShortName={3},LongName={4},CE_Code={5},Address1={7},Address2={8},Zip={9},City={10},State={11},CurrentDocPrefix={12},CurrentDocNumber={13} WHERE BreederID={0} AND FarmCode={1}"
        ElseIf commandName = "FarmsI4" Then
            commandText = "IF NOT EXISTS (SELECT * FROM Farms WHERE BreederID={0} AND FarmCode={1}) INSERT INTO Farms(BreederID,FarmCode,SiteID,ShortName,LongName,CE_Code,DefaultKaf,Address1,Address2,Zip,City,State,CurrentDocPrefix,CurrentDocNumber,Active,FwBatchAuto) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15})"
        ElseIf commandName = "FarrowingsU3" Then
            commandText = "UPDATE Farrowings SET BatchUID={1},IsFirstService={2},TotalBorn={3},LiveBorn={4},Mummified={5},Asphyxiated={6},Gilts={7},Weak={8},Weight={9},ShiftCode={10},Assisted={11},InductionTypeNumber={12},FromTime={13},ToTime={14},SowCondition={15},SowHealthStatus={16},PigletsHealthStatus={17},FarrowingInterval={18}, Added={19},Removed={20} WHERE EventUID={0}"
        ElseIf commandName = "FarrowingsI3" Then
            commandText = "INSERT INTO Farrowings(EventUID,BatchUID,IsFirstService,TotalBorn,LiveBorn,Mummified,Asphyxiated,Gilts,Weak,Weight,ShiftCode,Assisted,InductionTypeNumber,FromTime,ToTime,SowCondition,SowHealthStatus,PigletsHealthStatus,FarrowingInterval,Added,Removed) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17}, {18}, {19}, {20})"
        ElseIf commandName = "InseminationsU3" Then
            commandText = "UPDATE Inseminations SET BatchUID={1},BoarRegNumber={2},Natural={3},Count={4},HomoSperm={5},InductionTypeNumber={6},HeatQuality={7},CollectSemen={8},Discharging={9},SowCondition={10},SowHealthStatus={11},EmptyInterval={12},RepeatCount={13},BoarRegNumber2={14},Natural2={15},BoarRegNumber3={16},Natural3={17} WHERE EventUID={0}"
        ElseIf commandName = "InseminationsI3" Then
            commandText = "INSERT INTO Inseminations(EventUID,BatchUID,BoarRegNumber,Natural,Count,HomoSperm,InductionTypeNumber,HeatQuality,CollectSemen,Discharging,SowCondition,SowHealthStatus,EmptyInterval,RepeatCount,BoarRegNumber2,Natural2,BoarRegNumber3,Natural3) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17})"
        End If
    End Sub
    ''' <summary>
    ''' Checks that the batch continues the stored position of this site. Example: stored batch 17
    ''' with last row 4500 accepts only batch 18 starting at row 4501. With no stored row, both
    ''' values are -1, so only batch 0 starting at row 0 passes.
    ''' </summary>
    Private Sub TestBatch(ByVal SiteID As Integer, ByVal DatabaseName As String, ByVal BatchNumber As Integer, ByVal FirstRow As Integer)
        Dim mLastBatch, mLastRowNumber As Integer
        With pConfig.SqlCommand
            Try
                .Connection.Open()
                .Connection.ChangeDatabase(DatabaseName)

                .CommandText = "SELECT LastBatchNumber,LastRowNumber FROM rep.datasources WHERE SiteID=" & SiteID
                Dim rdr As SqlClient.SqlDataReader = .ExecuteReader()
                If rdr.Read Then
                    mLastBatch = CInt(rdr.GetValue(0))
                    mLastRowNumber = CInt(rdr.GetValue(1))
                Else
                    mLastBatch = -1
                    mLastRowNumber = -1
                End If
                rdr.Close()
                rdr = Nothing
            Catch ex As Exception
                Progress(ex.Message, ILogWriter.LineStyle.Err)
                Throw
            Finally
                .Connection.Close()
            End Try
        End With

        ' A batch starting at row 0 while the stored last batch is 0 skips both checks.
        If Not (FirstRow = 0 And mLastBatch = 0) Then
            If mLastBatch + 1 <> BatchNumber Then
                Throw New Exception(String.Format(My.Resources.Resource.BatchImportError1, BatchNumber, vbCrLf, mLastBatch))
            End If

            If mLastRowNumber + 1 <> FirstRow Then
                Throw New Exception(String.Format(My.Resources.Resource.BatchImportError2, BatchNumber, FirstRow, vbCrLf, mLastRowNumber, mLastBatch))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Splits a row on commas outside single quotes, putting the first five fields in a and the
    ''' rest in b, with their quotes kept. Example: "41,'d','Ev',2,'I',7,'a,b'" gives a = 41, 'd',
    ''' 'Ev', 2, 'I' and b = 7, 'a,b'.
    ''' </summary>
    Public Sub SplitQuotedString(ByVal Reader As StreamReader, ByVal Source As String, ByRef a As ArrayList, ByRef b As ArrayList)
        Dim i, j As Integer
        Dim c As String
        Dim InsideQuote As Boolean
        Dim OriginalSource As String = Source
        ' The appended comma makes the loop emit the last field too.
        Source &= ","

        Dim ColumnCount As Integer = 0
        j = 1
        For i = 1 To Len(Source)
            c = Mid(Source, i, 1)
            If c = "'" Then
                ' A doubled quote toggles twice and so leaves the state unchanged.
                InsideQuote = Not InsideQuote
            ElseIf c = "," Then
                If Not InsideQuote Then
                    If ColumnCount < 5 Then
                        a.Add(Mid(Source, j, i - j))
                    Else
                        b.Add(Mid(Source, j, i - j))
                    End If
                    j = i + 1
                    ColumnCount += 1
                End If
            End If
        Next
        ' An open quote at the end means the field goes on in the next line. That line is joined
        ' with a line break, the lists are cleared, and the whole row is parsed again. End of
        ' stream instead throws a syntax error.
        If InsideQuote Then
            If Reader.Peek >= 0 Then
                a.Clear()
                b.Clear()
                SplitQuotedString(Reader, OriginalSource & vbCrLf & Reader.ReadLine, a, b)
            Else
                Throw New Exception("Syntax error " & Source)
            End If
        End If
    End Sub
End Class
