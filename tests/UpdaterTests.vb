''' <summary>
''' Updater's rules (issue 6), run in the test's thread over updates held by the web server: one
''' schema, a failing script, and the database version when missing or empty.
''' </summary>
<Collection("apps")>
Public Class UpdaterTests
    ''' <summary>
    ''' The site comes from the shared "apps" fixture, so every test here uses the same site, log
    ''' and database server, and each test picks its own database and app names.
    ''' </summary>
    Private ReadOnly S As TestSite

    Public Sub New(ByVal fixture As AppsSite)
        S = fixture.Site
    End Sub

    ''' <summary>Creates a database file on the SQL Server stand-in.</summary>
    Private Function NewDb(ByVal name As String) As String
        ' The name serves as the database name, both logical file names and the base of the files,
        ' giving name.mdf and name_log.ldf in the site's folder; it is returned unchanged so that
        ' callers can pass it straight to Sql and Files.
        Dim f As String = Folder(S.Name)
        Sql("master", String.Format("CREATE DATABASE [{0}] ON (NAME={0}, FILENAME='{1}') LOG ON (NAME={0}_log, FILENAME='{2}')", name, Path.Combine(f, name & ".mdf"), Path.Combine(f, name & "_log.ldf")))
        Return name
    End Function

    ''' <summary>Database files as spGetDatabasesData gives them: {DatabaseName, FileName, Exists} each.</summary>
    Private Function Files(ByVal ParamArray rows()() As Object) As DataTable
        ' Each row array is added by position and must hold exactly three values in column order;
        ' Exists is typed Integer, so rows pass 1 for a present file and 0 for an absent one.
        Dim t As New DataTable
        t.Columns.Add("DatabaseName")
        t.Columns.Add("FileName")
        t.Columns.Add("Exists", GetType(Integer))
        For Each r In rows
            t.Rows.Add(r)
        Next
        Return t
    End Function

    ''' <summary>Runs the database part of the update of app 1.0; returns the log.</summary>
    Private Function Run(ByVal app As String, ByVal dbs As DataTable, Optional ByVal onlyDb As String = "", Optional ByVal onlySchema As String = "") As String
        ' The log is cleared before Start, so the returned text holds only this run; with onlyDb
        ' and onlySchema left empty, every row of dbs is taken.
        Dim u As New Updater(S.Form.Applications, False, False, True, False)
        u.XmlDoc = New Xml.XmlDocument
        u.XmlDoc.Load("http://" & WebServer & "/xml/update.aspx?App=" & app & "&Ver=1.0")
        u.SourcePath = "http://" & WebServer & "/files"
        u.Databases = dbs
        u.UpdateOnlyDatabase = onlyDb
        u.UpdateOnlySchema = onlySchema
        S.Form.Log.Clear()
        u.Start(Nothing)
        Return S.LogText
    End Function

    ''' <summary>
    ''' An empty schema reads the database-level version, which is kept apart from each schema's
    ''' version, as the first test shows.
    ''' </summary>
    Private Function Version(ByVal db As String, Optional ByVal schema As String = "") As Version
        Return Updater.GetDbVersion(S.Form.Config, db, schema)
    End Function

    <Fact>
    Public Sub OneSchemaTakesOnlyItsScriptsAndItsVersion()
        AppsSite.Put("update/UR2/1.0/1/Scripts/UDS.S1/01.sql", "CREATE TABLE T1(N int)")
        AppsSite.Put("update/UR2/1.0/1/Scripts/UDS.S2/01.sql", "CREATE TABLE T2(N int)")
        Dim db As String = NewDb("UR2")
        ' Both schema rows point at the same database, but the run is limited to it and to S1, so
        ' only the UDS.S1 script may run; the scripts sit under 1.0/1, matching the expected
        ' version 1.0.1.
        Run("UR2", Files({"UDS.S1", db, 1}, {"UDS.S2", db, 1}), db, "S1")
        Assert.Equal(0, Sql(db, "SELECT count(*) FROM T1").Rows(0)(0))
        Assert.ThrowsAny(Of Exception)(Sub() Sql(db, "SELECT count(*) FROM T2"))
        Assert.Equal(New Version(1, 0, 1), Version(db, "S1"))
        Assert.Null(Version(db, "S2"))
        Assert.Null(Version(db))
    End Sub

    <Fact>
    Public Sub AFailingScriptStopsOnlyItsFileAndAMissingFileIsSkipped()
        ' Source exists only in the good database, so 01_fill fails in the bad one; 02_table must
        ' then not run there and no version may be stored, while both scripts run in the good one.
        AppsSite.Put("update/UR3/1.0/1/Scripts/UDF/01_fill.sql", "INSERT INTO Source VALUES (1)")
        AppsSite.Put("update/UR3/1.0/1/Scripts/UDF/02_table.sql", "CREATE TABLE T(N int)")
        Dim good As String = NewDb("UR3_GOOD"), bad As String = NewDb("UR3_BAD")
        Sql(good, "CREATE TABLE Source(N int)")
        ' The bad row comes before the good one, so a failure in an earlier database must not stop
        ' a later one; UR3_GONE has Exists 0 and must be logged as skipped, and the failure's text
        ' naming Source must reach the log.
        Dim log As String = Run("UR3", Files({"UDF", bad, 1}, {"UDF", good, 1}, {"UDF", "UR3_GONE", 0}))
        Assert.Contains("Source", log)
        Assert.Contains("UR3_GONE" & vbTab & BridaTia.My.Resources.Resource.LogSkipped, log)
        Assert.DoesNotContain(BridaTia.My.Resources.Resource.LogAppUpdateSucceeded, log)
        Assert.ThrowsAny(Of Exception)(Sub() Sql(bad, "SELECT count(*) FROM T"))
        Assert.Null(Version(bad))
        Assert.Equal(0, Sql(good, "SELECT count(*) FROM T").Rows(0)(0))
        Assert.Equal(New Version(1, 0, 1), Version(good))
    End Sub

    <Fact>
    Public Sub DbVersionIsNothingWhenMissingAndZeroWhenEmpty()
        Dim db As String = NewDb("UVER")
        Assert.Null(Version(db))
        ' A version written from empty strings reads back as 0.0.0, which differs from the Nothing
        ' of a database that never had one.
        Updater.SetDbVersion(S.Form.Config, db, "", "")
        Assert.Equal(New Version(0, 0, 0), Version(db))
    End Sub
End Class
