''' <summary>
''' A site whose one application database (logical Db, file DbFile) is a replication source and
''' target, with the rep schema, Changes, Commands and a replicated table (Animals) that the
''' product's application databases carry, and the checksum and reindex procedures the jobs call.
''' </summary>
Public Class ReplicationSite
    Implements IDisposable
    Public ReadOnly Site As New TestSite("repl")
    Public ReadOnly Db, DbFile As String

    Public Sub New()
        Site.Item("Security", "BatchLimit") = "1"
        Site.Item("Security", "DownloadFiles") = "1"
        Site.WithSite()
        Db = "P" & Site.Name.Substring(4).ToUpper
        DbFile = Db & "_001"
        Sql(Site.Name, "INSERT INTO DatabaseFiles(SiteID,DatabaseName,Suffix) VALUES (1,@p0,'001')", Db)
        Sql("master", "CREATE DATABASE [" & DbFile & "]")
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
            Sql(DbFile, s)
        Next
        Site.Node("apps")
        Site.Click("apps", "reload")
    End Sub

    ''' <summary>Opens the database's node under "send" or "receive" (again, when it is open already).</summary>
    Public Sub Show(ByVal side As String)
        Dim n As TreeNode = Site.Form.TreeView.Nodes.Find(side, True)(0)
        Site.Form.TreeView.SelectedNode = n
        Site.Form.TreeView.SelectedNode = n.Nodes(DbFile)
        TestSite.Pump(50)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Site.Close()
    End Sub
End Class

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
        Sql(R.DbFile, "INSERT INTO rep.DataSources(SiteID,ClientName,SiteName,DatabaseName) VALUES (3,'Farm','South',@p0)", R.Db)
        R.Show("receive")
        Dim item As ListViewItem = Site.Form.ListView.Items.Cast(Of ListViewItem).Single(Function(i) i.SubItems(1).Text = "003")
        Assert.True(item.Checked)
        Assert.Equal("South", item.SubItems(3).Text)
        item.Checked = False
        TestSite.Pump(50)
        Assert.Equal(0L, CLng(Sql(R.DbFile, "SELECT Active FROM rep.DataSources WHERE SiteID=3").Rows(0)(0)))
        Console.WriteLine(Site.LogText)
    End Sub
End Class
