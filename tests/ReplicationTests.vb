''' <summary>
''' A site whose one application database (logical Db, file DbFile) is a replication source and
''' target, with the rep schema, Changes, Commands and a replicated table (Animals) that the
''' product's application databases carry, and the checksum and reindex procedures the jobs call.
''' </summary>
Public Class ReplicationSite
    Implements IDisposable
    Public ReadOnly Site As New TestSite("repl")
    ''' <summary>
    ''' Db is the logical name that goes into batch headers and file names; DbFile is the physical
    ''' database that the Sql calls target, formed from Db and the suffix registered for it in
    ''' DatabaseFiles.
    ''' </summary>
    Public ReadOnly Db, DbFile As String

    Public Sub New()
        Site.Item("Security", "BatchLimit") = "1"
        Site.WithSite()
        ' Drops the first four characters of the site name and upper-cases the rest, so a name
        ' such as "replab" would give "PAB"; a name shorter than four characters makes Substring
        ' throw.
        Db = "P" & Site.Name.Substring(4).ToUpper
        ' The "_001" matches the Suffix '001' inserted next, so "PAB" maps to the physical
        ' database "PAB_001".
        DbFile = Db & "_001"
        ' Registers the logical name for site 1 in the site's own database.
        Sql(Site.Name, "INSERT INTO DatabaseFiles(SiteID,DatabaseName,Suffix) VALUES (1,@p0,'001')", Db)
        ' Created from master because DbFile does not exist yet; the brackets allow any characters
        ' the derived name may hold.
        Sql("master", "CREATE DATABASE [" & DbFile & "]")
        ' The Commands row fills {0} and {1} from a change's data fields and @SiteId from the
        ' source. spCheckSum_1 returns "Animals_" plus the count of that site's Animals rows,
        ' which is where a batch header's "CheckSumValue: Animals_0" comes from. The SiteID
        ' extended property of 1 gives the "_0001" in batch names.
        For Each s As String In {"CREATE SCHEMA rep",
            "CREATE TABLE rep.DataSources(SiteID smallint NOT NULL PRIMARY KEY, ClientName nvarchar(50) NOT NULL, SiteName nvarchar(50) NOT NULL, DatabaseName varchar(50) NOT NULL, LastBatchNumber int NOT NULL DEFAULT 0, LastRowNumber int NOT NULL DEFAULT 0, LastEventDate datetime NULL, ExecutedDate datetime NULL, Active bit NOT NULL DEFAULT 1)",
            "CREATE TABLE rep.DataBatches(BatchNumber int NOT NULL PRIMARY KEY, LastRowNumber int NOT NULL, [Size] int NOT NULL, CompressedSize int NOT NULL, LastEventDate datetime NULL, SendDate datetime NULL)",
            "CREATE TABLE Changes(RowID int IDENTITY(1,1) PRIMARY KEY, DateChange datetime NOT NULL DEFAULT getdate(), SiteID smallint NOT NULL, BatchNumber int NULL, AppCode varchar(3) NULL, TableName varchar(50) NOT NULL, TableVersion int NOT NULL, CommandType char(1) NOT NULL, RowData nvarchar(max) NOT NULL)",
            "CREATE TABLE Commands(TableName varchar(50) NOT NULL, CommandType char(1) NOT NULL, TableVersion int NOT NULL, CommandText nvarchar(max) NOT NULL)",
            "INSERT INTO Commands VALUES ('Animals','I',1,'INSERT INTO Animals(SiteID,AnimalID,Name) VALUES (@SiteId,{0},{1})')",
            "CREATE TABLE Animals(SiteID smallint NOT NULL, AnimalID int NOT NULL, Name nvarchar(50) NOT NULL)",
            "CREATE PROCEDURE spCheckSum_1 @SiteID int AS SELECT 'Animals_' + CAST(COUNT(*) AS varchar(10)) FROM Animals WHERE SiteID=@SiteID",
            "CREATE PROCEDURE spReindex AS RETURN 0",
            "EXEC sp_addextendedproperty 'SiteID', '1'",
            "EXEC sp_addextendedproperty 'CheckSumVersion', '1'"}
            ' Each statement is sent on its own because CREATE SCHEMA and CREATE PROCEDURE must
            ' each be the only statement in their T-SQL batch.
            Sql(DbFile, s)
        Next
        Site.Node("apps")
        ' Reloading after the database exists lets the tree offer a child keyed DbFile under
        ' "send" and "receive", which Show looks up.
        Site.Click("apps", "reload")
    End Sub

    ''' <summary>Opens the database's node under "send" or "receive" (again, when it is open already).</summary>
    Public Sub Show(ByVal side As String)
        ' Find searches the whole tree by key; indexing the result throws when no node has that
        ' key.
        Dim n As TreeNode = Site.Form.TreeView.Nodes.Find(side, True)(0)
        Site.Form.TreeView.SelectedNode = n
        ' Selecting the side node first forces a real change of selection, so selecting the
        ' database node afterwards reloads its list even when it was already selected.
        Site.Form.TreeView.SelectedNode = n.Nodes(DbFile)
        ' Lets the form process the selection before a test reads the list.
        TestSite.Pump(50)
    End Sub

    ''' <summary>
    ''' Puts batch Number of site SiteId on the web server (or into Folder) as CreateDataBatch writes
    ''' it: the header, the command list and rows FirstRow.. that insert Animals.
    ''' </summary>
    Public Function Batch(ByVal siteId As Integer, ByVal number As Integer, ByVal firstRow As Integer, ByVal rows As Integer, Optional ByVal folder As String = Nothing) As String
        ' With Db "PAB", site 7 and batch 2 the name is "PAB_0007_0002"; the zip and its text
        ' entry both take this name.
        Dim name As String = String.Format("{0}_{1:0000}_{2:0000}", Db, siteId, number)
        ' LastRow is the last row number the batch holds: first row 3 with 2 rows gives "LastRow:
        ' 4" and "RowsCount: 2". "Animals: I1" lists table Animals, command type I, version 1,
        ' matching the Commands row, and the 80 '=' line ends the command list.
        Dim t As String = Header(siteId, number, firstRow, "LastRow: " & (firstRow + rows - 1) & vbCrLf & "RowsCount: " & rows) & "Animals: I1" & vbCrLf & StrDup(80, "=") & vbCrLf
        For i As Integer = firstRow To firstRow + rows - 1
            ' The first five fields are row number, date (its day is the batch number), table,
            ' version and command type; the last two fill the INSERT's {0} and {1}. Row 3 of batch
            ' 2 becomes "3,'2024-01-02 10:00:00.000','Animals',1,'I',3,'A3'", so AnimalID always
            ' equals the row number.
            t &= String.Format("{0},'2024-01-{1:00} 10:00:00.000','Animals',1,'I',{0},'A{0}'", i, number) & vbCrLf
        Next
        ' The default folder is the web server's data folder for Db, the same place the send test
        ' looks for uploaded batches.
        Zip(If(folder, Path.Combine(WebData, "files", "data", Db)), name, t)
        Return name
    End Function

    ''' <summary>A batch's header lines up to its separator, with the line given where RowsCount stands.</summary>
    Public Function Header(ByVal siteId As Integer, ByVal number As Integer, ByVal firstRow As Integer, ByVal rowsLine As String) As String
        ' The header ends with a 16-character separator and "CheckSumValue: 0"; rowsLine may carry
        ' LastRow, RowsCount, both or neither, which lets the joiner test build headers with
        ' missing lines.
        Return String.Format("DatabaseName: {0}{5}SiteID: {1}{5}BatchNumber: {2}{5}FirstRow: {3}{5}{4}{5}CheckSumVersion: 1{5}CheckSumValue: 0{5}================{5}", Db, siteId, number, firstRow, rowsLine, vbCrLf)
    End Function

    ''' <summary>Writes Folder/Name.zip with the one entry Name.txt that holds Content.</summary>
    Public Shared Sub Zip(ByVal folder As String, ByVal name As String, ByVal content As String)
        Directory.CreateDirectory(folder)
        ' Disposing the stream at the end of Using completes the archive and closes the file;
        ' GetBytes writes the text as UTF-8 without a byte-order mark.
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(Path.Combine(folder, name & ".zip")))
            z.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry(name & ".txt"))
            Dim b() As Byte = Text.Encoding.UTF8.GetBytes(content)
            z.Write(b, 0, b.Length)
        End Using
    End Sub

    ''' <summary>Clicks the button and processes messages until the background job it starts has ended.</summary>
    Public Sub RunToEnd(ByVal tag As String)
        ' The worker is captured before the click because the wait ends only once the form holds a
        ' different BackgroundWorker instance; the wait is bounded by 30000 in Pump's first
        ' argument.
        Dim bw As ComponentModel.BackgroundWorker = Site.Form.BackgroundWorker
        Site.Click("apps", tag)
        TestSite.Pump(30000, Function() Site.Form.BackgroundWorker IsNot bw)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once, after every test of ReplicationTests, since xUnit disposes a class fixture
        ' when the class is done.
        Site.Close()
    End Sub
End Class

''' <summary>
''' xUnit builds one ReplicationSite for all these tests, so rows, batches and files made by one
''' test remain for the next; tests therefore count existing batches or deactivate other sources
''' instead of assuming a clean database.
''' </summary>
Public Class ReplicationTests
    Implements IClassFixture(Of ReplicationSite)
    Private ReadOnly R As ReplicationSite
    Private ReadOnly Site As TestSite

    Public Sub New(ByVal fixture As ReplicationSite)
        R = fixture
        Site = fixture.Site
    End Sub

    <Fact>
    Public Sub DataSourcesAreListedAndTheCheckSetsActive()
        ' Active is left to its default of 1, so the source should appear checked; its list item
        ' shows the site id padded to three digits.
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName) VALUES (3,'Farm','South',@p0)", R.Db)
        R.Show("receive")
        Dim item As ListViewItem = Site.Form.ListView.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(1).Text = "003")
        Assert.True(item.Checked)
        Assert.Equal("South", item.SubItems(3).Text)
        ' Unchecking should write Active = 0 to rep.DataSources once the form has processed the
        ' change.
        item.Checked = False
        TestSite.Pump(50)
        ' CLng turns the bit column's Boolean into a number, False giving 0.
        Assert.Equal(0L, CLng(Sql(R.DbFile, "SELECT Active FROM rep.DataSources WHERE SiteID=3").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AddDataSourceInsertsTheSitesChosenFromTheWebServersList()
        ' Each site gets one batch on the web server; the test expects the dialog to offer only
        ' the sites that are not yet data sources.
        For Each s As Integer In {8, 9, 10}
            R.Batch(s, 1, 1, 1)
        Next
        ' Site 10 is already a source, so it should be left out of the offer even though sites.xml
        ' lists it.
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName) VALUES (10,'Farm','Old',@p0)", R.Db)
        File.WriteAllText(Path.Combine(WebData, "sites.xml"), "<Sites><Site SiteID='8' Client='Farm' Site='East'/><Site SiteID='9' Client='Farm' Site='West'/><Site SiteID='10' Client='Farm' Site='Old'/></Sites>")
        R.Show("receive")
        Dim offered As String = Nothing
        Using d As New Dialogs
            ' The handler runs when the dialog opens; only site 8 is ticked, so only it should be
            ' inserted, taking its SiteName "East" from sites.xml.
            d.Expect(Of frmAddDataSource)(Sub(f)
                                              offered = String.Join(",", f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                              f.ListView1.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "8").Checked = True
                                              f.DialogResult = DialogResult.OK
                                          End Sub)
            Site.Click("apps", "adddatasource")
            ' Zero pending expectations shows the dialog actually opened.
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal("8,9", offered)
        Assert.Equal("East", Sql(R.DbFile, "SELECT SiteName FROM rep.DataSources WHERE SiteID=8").Rows(0)(0))
        Assert.Equal(0, Sql(R.DbFile, "SELECT * FROM rep.DataSources WHERE SiteID=9").Rows.Count)
        Assert.Contains(Site.Form.ListView.Items.Cast(Of ListViewItem), Function(i) i.SubItems(1).Text = "008")
    End Sub

    ''' <summary>
    ''' Makes site SiteId the one active data source, with its batches 1 (rows 1-2) and 2 (rows 3-4)
    ''' on the web server, and opens the list.
    ''' </summary>
    Private Sub OnlyActiveSource(ByVal siteId As Integer, ByVal siteName As String)
        ' Other tests leave sources behind in the shared database; deactivating them all keeps the
        ' import to this one site.
        Sql(R.DbFile, "UPDATE rep.DataSources SET Active=0")
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName) VALUES (@p0,'Farm',@p1,@p2)", siteId, siteName, R.Db)
        R.Batch(siteId, 1, 1, 2)
        ' Batch 2 starts at row 3, right after batch 1's last row, so the two batches continue
        ' each other.
        R.Batch(siteId, 2, 3, 2)
        R.Show("receive")
    End Sub

    <Fact>
    Public Sub LoadDataImportsTheBatchesOfTheActiveSourcesUpToTheCountChosen()
        OnlyActiveSource(7, "North")
        Dim offered As Decimal
        Using d As New Dialogs
            d.Expect(Of frmImportCount)(Sub(f)
                                            ' The maximum should equal the number of batches
                                            ' waiting, 2; choosing 1 should import batch 1 alone.
                                            offered = f.NumericUpDown1.Maximum
                                            f.NumericUpDown1.Value = 1
                                            f.DialogResult = DialogResult.OK
                                        End Sub)
            R.RunToEnd("loaddata")
        End Using
        Assert.Equal(2D, offered)
        ' Batch 1 holds rows 1 and 2, and AnimalID equals the row number, so exactly AnimalIDs 1
        ' and 2 are expected.
        Assert.Equal("1,2", String.Join(",", Sql(R.DbFile, "SELECT AnimalID FROM Animals WHERE SiteID=7 ORDER BY AnimalID").Rows.Cast(Of DataRow).Select(Function(x) x(0))))
        Dim row As DataRow = Sql(R.DbFile, "SELECT LastBatchNumber,LastRowNumber FROM rep.DataSources WHERE SiteID=7").Rows(0)
        Assert.Equal({1L, 2L}, row.ItemArray.Select(Function(x) CLng(x)))
        Assert.Equal("1", Site.Form.ListView.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(1).Text = "007").SubItems(4).Text)
    End Sub

    ''' <summary>Two changes of site 1 made into a batch by "createdatabatch"; returns its number.</summary>
    Private Function CreateBatch() As Integer
        ' Earlier tests may already have made batches, so the new batch number is taken as one
        ' more than the batches recorded so far.
        Dim n As Integer = Sql(R.DbFile, "SELECT * FROM rep.DataBatches").Rows.Count + 1
        ' BatchNumber stays NULL, which marks these two changes as not yet in a batch; RowData
        ' holds the fields that fill the command's placeholders.
        Sql(R.DbFile, "INSERT INTO Changes(SiteID,TableName,TableVersion,CommandType,RowData) VALUES (1,'Animals',1,'I','1,''Rex'''), (1,'Animals',1,'I','2,''Max''')")
        R.Show("send")
        Site.Click("apps", "createdatabatch")
        Return n
    End Function

    <Fact>
    Public Sub CreateDataBatchWritesTheZippedBatchAndRecordsIt()
        Dim n As Integer = CreateBatch()
        ' "_0001" comes from the database's SiteID extended property of 1.
        Dim name As String = String.Format("{0}_0001_{1:0000}", R.Db, n)
        Dim text As String
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(Path.Combine(Site.Item("Paths", "Batches"), name & ".zip"))
            ' Carriage returns are removed so the expected header can be written with line feeds
            ' alone.
            text = New StreamReader(z.GetInputStream(z.GetEntry(name & ".txt"))).ReadToEnd().Replace(vbCr, "")
        End Using
        Dim last As Integer = CInt(Sql(R.DbFile, "SELECT MAX(RowID) FROM Changes").Rows(0)(0))
        ' FirstRow and LastRow are expected to be the two RowIDs just inserted, and the checksum
        ' to report no Animals rows for site 1.
        Assert.StartsWith(String.Format("DatabaseName: {0}{4}SiteID: 1{4}BatchNumber: {1}{4}FirstRow: {2}{4}LastRow: {3}{4}RowsCount: 2{4}CheckSumVersion: 1{4}CheckSumValue: Animals_0{4}", R.Db, n, last - 1, last, vbLf), text)
        Assert.Contains("Animals: I1" & vbLf & StrDup(80, "="), text)
        Assert.Contains(String.Format("{0},'", last), text)
        Assert.Equal(CLng(last), CLng(Sql(R.DbFile, "SELECT LastRowNumber FROM rep.DataBatches WHERE BatchNumber=@p0", n).Rows(0)(0)))
        ' Every change, including any left over by earlier tests, should now carry a batch number.
        Assert.Equal(0, Sql(R.DbFile, "SELECT * FROM Changes WHERE BatchNumber IS NULL").Rows.Count)
        ' The newest batch is expected at the top of the list.
        Assert.Equal(n.ToString("0000"), Site.Form.ListView.Items(0).SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub CreateDataBatchClosesAGapInTheChangesWhenAskedAndMakesTheBatchNextTime()
        Dim n As Integer = Sql(R.DbFile, "SELECT * FROM rep.DataBatches").Rows.Count + 1
        Sql(R.DbFile, "INSERT INTO Changes(SiteID,TableName,TableVersion,CommandType,RowData) VALUES (1,'Animals',1,'I','1,''Rex'''), (1,'Animals',1,'I','2,''Max'''), (1,'Animals',1,'I','3,''Bo''')")
        Dim last As Long = CLng(Sql(R.DbFile, "SELECT MAX(RowID) FROM Changes").Rows(0)(0))
        ' Removing the first of the three new changes leaves a hole in the RowIDs where the next
        ' batch should begin.
        Sql(R.DbFile, "DELETE Changes WHERE RowID=@p0", last - 2)
        R.Show("send")
        Using d As New Dialogs
            ' Confirms the message about the gap with OK.
            d.ExpectMessage(DialogResult.OK)
            Site.Click("apps", "createdatabatch")
            Assert.Equal(0, d.Pending)
        End Using
        ' After confirming, the row that followed the hole should now carry its RowID, leaving
        ' rows last-2 and last unbatched and no batch made.
        Assert.Equal({last - 2, last}, Sql(R.DbFile, "SELECT RowID FROM Changes WHERE BatchNumber IS NULL ORDER BY RowID").Rows.Cast(Of DataRow).Select(Function(x) CLng(x(0))))
        Assert.Equal(n - 1, Sql(R.DbFile, "SELECT * FROM rep.DataBatches").Rows.Count)
        ' The second click should then make batch n starting with the moved row.
        Site.Click("apps", "createdatabatch")
        Assert.Equal(CLng(n), CLng(Sql(R.DbFile, "SELECT BatchNumber FROM Changes WHERE RowID=@p0", last - 2).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub SendDataBatchUploadsTheUnsentBatchesAndMarksThemSentEachTime()
        Dim n As Integer = CreateBatch()
        ' Each batch is created and sent in its own run, so both uploads have to be found
        ' afterwards.
        R.RunToEnd("senddatabatch")
        n = CreateBatch()
        R.RunToEnd("senddatabatch")
        For Each k As Integer In {n - 1, n}
            Assert.True(File.Exists(Path.Combine(WebData, "files", "data", R.Db, String.Format("{0}_0001_{1:0000}.zip", R.Db, k))))
        Next
        Assert.Equal(0, Sql(R.DbFile, "SELECT * FROM rep.DataBatches WHERE SendDate IS NULL").Rows.Count)
        ' Column 6 of the newest batch shows its send date, which should no longer be empty.
        Assert.NotEqual("", Site.Form.ListView.Items(0).SubItems(6).Text)
    End Sub

    <Fact>
    Public Sub ManualSendShowsTheLicenceServersRefusalAndSendsNothing()
        Dim err As String = Nothing, ok As Boolean = True
        ' DownloadFiles is true only while the send node opens, which should leave the manualsend
        ' button visible after the flag is reset.
        Site.Form.Config.DownloadFiles = True
        Site.Node("send")
        Site.Form.Config.DownloadFiles = False
        Assert.True(Site.Form.ToolStrip.Items.Cast(Of ToolStripItem).Single(Function(b) CStr(b.Tag) = "apps\manualsend").Visible)
        Using d As New Dialogs
            d.Expect(Of frmSendBatch)(Sub(f)
                                          f.TxtID.Text = "1"
                                          f.txtPassword.Text = "pwd"
                                          ' The test expects the credentials to be refused, the
                                          ' refusal shown in lblErr and OK to stay disabled; the
                                          ' dialog is then cancelled.
                                          f.btnLoad.PerformClick()
                                          err = f.lblErr.Text
                                          ok = f.btnOK.Enabled
                                          f.DialogResult = DialogResult.Cancel
                                      End Sub)
            Site.Click("apps", "manualsend")
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Contains("refuses", err)
        Assert.False(ok)
        ' Nothing may have been uploaded, which is checked through the log.
        Assert.DoesNotContain("Uploading files", Site.LogText)
    End Sub

    <Fact>
    Public Sub OfflineLoadDataSavesTheBatchesThatJoinBatchMerges()
        OnlyActiveSource(6, "West")
        ' With DownloadFiles set, loaddata is expected to save the batches for offline use instead
        ' of importing them.
        Site.Form.Config.DownloadFiles = True
        Using d As New Dialogs
            d.Expect(Of frmSaveUpdates)(Sub(f) f.DialogResult = DialogResult.OK)
            Site.Click("apps", "loaddata")
            ' Reset inside the Using so later steps and tests see the flag off.
            Site.Form.Config.DownloadFiles = False
            Assert.Equal(0, d.Pending)
        End Using
        ' Offline batches are expected under a folder named by the four-digit site id, keeping
        ' their batch file names.
        Assert.True(File.Exists(Path.Combine(Site.Item("Paths", "Offline"), "Data", "Site_0006", R.Db & "_0006_0002.zip")))
        Assert.Equal(0, Sql(R.DbFile, "SELECT * FROM Animals WHERE SiteID=6").Rows.Count)
        ' the list, not reloaded, still saves its ticks into the database file
        Dim item As ListViewItem = Site.Form.ListView.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(1).Text = "006")
        item.Checked = False
        TestSite.Pump(50)
        Assert.Equal(0L, CLng(Sql(R.DbFile, "SELECT Active FROM rep.DataSources WHERE SiteID=6").Rows(0)(0)))
        Dim target As String = Path.Combine(Folder(Site.Name), "joined.txt")
        ' The selected source is the one whose saved batches joinbatch merges into the file chosen
        ' in the save dialog.
        item.Selected = True
        Using New Dialogs().ExpectFile(target)
            Site.Click("apps", "joinbatch")
        End Using
        Dim lines() As String = File.ReadAllLines(target)
        ' The joined header takes the first batch's number and first row and adds the row counts,
        ' 2 + 2 = 4.
        Assert.Equal({"DatabaseName: " & R.Db, "SiteID: 6", "BatchNumber: 1", "FirstRow: 1", "RowsCount: 4"}, lines.Take(5))
        Assert.Equal({"Animals: I1", StrDup(80, "=")}, lines.Skip(8).Take(2))
        ' Rows of both batches follow the command list in order, 1 to 4.
        Assert.Equal({"1", "2", "3", "4"}, lines.Skip(10).Select(Function(x) x.Split(","c)(0)))
    End Sub

    <Fact>
    Public Sub ImportTakesOnlyTheBatchThatContinuesTheSourcesLastBatchAndRow()
        ' Site 5 has reached batch 3 and row 30, so only batch 4 starting at row 31 continues it;
        ' site 4 starts from 0 and 0.
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName,LastBatchNumber,LastRowNumber) VALUES (5,'Farm','Hill',@p0,3,30)", R.Db)
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName) VALUES (4,'Farm','Vale',@p0)", R.Db)
        Dim dir As String = Folder(Site.Name & "/import")
        ' Built directly against a private folder, so the imports go through ImportBatch without
        ' the web server.
        Dim rep As New Replicator(Site.Form.Config, Nothing) With {.SourcePath = dir, .DbLogicalName = R.Db, .DbPhysicalName = R.DbFile}
        Dim import As Action(Of Integer, Integer, Integer) = Sub(s, n, first) rep.ImportBatch(s, n, R.Batch(s, n, first, 1, dir), Now, False)
        ' Batch 5 skips batch 4 and should be refused with the first error.
        Assert.Equal(String.Format(BridaTia.My.Resources.Resource.BatchImportError1, 5, vbCrLf, 3), Assert.Throws(Of Exception)(Sub() import(5, 5, 31)).Message)
        ' Batch 4 starting at row 35 leaves rows 31 to 34 missing and should be refused with the
        ' second error.
        Assert.Equal(String.Format(BridaTia.My.Resources.Resource.BatchImportError2, 4, 35, vbCrLf, 30, 3), Assert.Throws(Of Exception)(Sub() import(5, 4, 35)).Message)
        import(5, 4, 31)
        ' A source still at batch 0 and row 0 accepts batch 2 beginning at row 0 here.
        import(4, 2, 0)
        ' Site 5 should record batch 4 and row 31, site 4 batch 2 and row 0, each batch holding
        ' one row.
        Assert.Equal("4 31,2 0", String.Join(",", Sql(R.DbFile, "SELECT LastBatchNumber,LastRowNumber FROM rep.DataSources WHERE SiteID IN (5,4) ORDER BY SiteID DESC").Rows.Cast(Of DataRow).Select(Function(x) x(0) & " " & x(1))))
    End Sub

    <Fact>
    Public Sub BatchJoinerMergesCommandListsAndTakesNoBatchWithoutItsHeaderLines()
        Dim dir As String = Folder(Site.Name & "/join")
        ReplicationSite.Zip(dir, "a", R.Header(2, 1, 1, "RowsCount: 1") & "Animals: I1,U1" & vbCrLf & "===" & vbCrLf & "a-row" & vbCrLf)
        ' Batch b writes "RowsCount:2" without a space; the joined total of 3 expects it to be
        ' read as 2.
        ReplicationSite.Zip(dir, "b", R.Header(2, 2, 2, "LastRow: 3" & vbCrLf & "RowsCount:2") & "Animals: U1,D1" & vbCrLf & "Pens: I1" & vbCrLf & "===" & vbCrLf & "b-row" & vbCrLf)
        ReplicationSite.Zip(dir, "c", R.Header(2, 3, 4, "LastRow: 4") & "Pens: U1" & vbCrLf & "===" & vbCrLf & "c-row" & vbCrLf)
        ' Batch c has no RowsCount line and batch d's command line has no colon; both should be
        ' refused.
        ReplicationSite.Zip(dir, "d", R.Header(2, 3, 4, "RowsCount: 1") & "Pens" & vbCrLf & "===" & vbCrLf & "d-row" & vbCrLf)
        Dim j As New BatchJoiner(Site.Form, "rules")
        j.Add(dir, "", "a", "1")
        j.Add(dir, "", "b", "2")
        ' A second joiner takes the refused batches so that j keeps only a and b.
        Dim k As New BatchJoiner(Site.Form, "rules")
        Assert.Contains("RowsCount", Assert.Throws(Of Exception)(Sub() k.Add(dir, "", "c", "3")).Message)
        Assert.Contains("command", Assert.Throws(Of Exception)(Sub() k.Add(dir, "", "d", "3")).Message)
        Dim target As String = Path.Combine(dir, "joined.txt")
        ' Temporary files are listed before Finish so the test can check that Finish leaves none
        ' behind.
        Dim temps() As String = Directory.GetFiles(Path.GetTempPath(), "*.tmp")
        Using New Dialogs().ExpectFile(target)
            j.Finish()
        End Using
        Assert.Equal(temps, Directory.GetFiles(Path.GetTempPath(), "*.tmp"))
        Dim lines() As String = File.ReadAllLines(target)
        Assert.Equal({"BatchNumber: 1", "FirstRow: 1", "RowsCount: 3"}, lines.Skip(2).Take(3))
        ' Command lists are merged per table in first-seen order without repeats, I1,U1 plus U1,D1
        ' giving I1,U1,D1, then Pens. An 80-character separator replaces the inputs' "===" and the
        ' rows follow in the order their batches were added.
        Assert.Equal({"Animals: I1,U1,D1", "Pens: I1", StrDup(80, "="), "a-row", "b-row"}, lines.Skip(8))
    End Sub
End Class
