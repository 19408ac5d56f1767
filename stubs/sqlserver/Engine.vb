' Stand-in for SQL Server: one client session. Runs T-SQL statements against the SQLite file of
' the current database, keeps the catalog (master.db) and answers the system procedures and
' the database statements (CREATE/DROP/ALTER DATABASE, BACKUP, RESTORE, DBCC) the program sends.
Imports Mono.Data.Sqlite

Public Class DbInfo
  Public Name, Collation, DataName, DataPath, LogName, LogPath As String
  Public Id, Compat As Integer
End Class

Public Class Engine
  Public Shared DataDir, Login, Password As String
  Public Shared Catalog As New Dictionary(Of String, DbInfo)(StringComparer.OrdinalIgnoreCase)
  Shared TranSeq As Long

  Public Out As Tds
  Public Db As String = "master", LoginDb As String = "master"
  Dim Cn As SqliteConnection
  Dim Schemas As New HashSet(Of String)
  Dim TranCount As Integer
  Dim Frames As New Stack(Of Dictionary(Of String, Object))
  Dim ProcDepth As Integer, InRpc As Boolean, ReturnValue As Integer

  ReadOnly Property Vars As Dictionary(Of String, Object)
    Get
      Return Frames.Peek()
    End Get
  End Property

#Region " catalog "
  Shared Sub Init(dir As String)
    DataDir = Path.GetFullPath(dir)
    Directory.CreateDirectory(DataDir)
    SqliteFunction.RegisterFunction(GetType(TPlus))
    SqliteFunction.RegisterFunction(GetType(TLeft))
    SqliteFunction.RegisterFunction(GetType(TRight))
    Dim m = Path.Combine(DataDir, "master.db")
    Using c = OpenFile(m, False)
      NewDbTables(c, "master", "mastlog")
      Run(c, "CREATE TABLE IF NOT EXISTS databases(name TEXT COLLATE NOCASE PRIMARY KEY, database_id INTEGER, compatibility_level INTEGER, collation_name TEXT, data_name TEXT, data_path TEXT, log_name TEXT, log_path TEXT)")
      Run(c, "INSERT OR IGNORE INTO databases VALUES('master', 1, 150, 'Czech_CI_AS', 'master', @p, 'mastlog', @p)", m)
      Using r = Cmd(c, "SELECT * FROM databases").ExecuteReader()
        While r.Read()
          Catalog(r.GetString(0)) = New DbInfo With {.Name = r.GetString(0), .Id = CInt(r.GetInt64(1)), .Compat = CInt(r.GetInt64(2)), .Collation = r.GetString(3), .DataName = r.GetString(4), .DataPath = r.GetString(5), .LogName = r.GetString(6), .LogPath = r.GetString(7)}
        End While
      End Using
    End Using
  End Sub

  Shared Sub SaveDb(d As DbInfo, Optional drop As Boolean = False)
    SyncLock Catalog
      Using c = OpenFile(Catalog("master").DataPath, True)
        Run(c, "DELETE FROM databases WHERE name=@p", d.Name)
        If drop Then Catalog.Remove(d.Name) : Return
        Run(c, "INSERT INTO databases VALUES(@p, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", d.Name, d.Id, d.Compat, d.Collation, d.DataName, d.DataPath, d.LogName, d.LogPath)
        Catalog(d.Name) = d
      End Using
    End SyncLock
  End Sub

  Shared Function OpenFile(file As String, mustExist As Boolean) As SqliteConnection
    If mustExist AndAlso Not IO.File.Exists(file) Then Throw New SqlError("Unable to open the physical file """ & file & """.", 5120)
    Dim c As New SqliteConnection("Data Source=" & file & ";Version=3")
    c.Open()
    Run(c, "PRAGMA busy_timeout=20000")
    Return c
  End Function

  ''' <summary>The tables every database file keeps: procedures, schemas, extended properties, logical file names.</summary>
  Shared Sub NewDbTables(c As SqliteConnection, dataName As String, logName As String)
    Run(c, "CREATE TABLE IF NOT EXISTS __procs(name TEXT COLLATE NOCASE PRIMARY KEY, body TEXT)")
    Run(c, "CREATE TABLE IF NOT EXISTS __schemas(name TEXT COLLATE NOCASE PRIMARY KEY)")
    Run(c, "CREATE TABLE IF NOT EXISTS __props(class INTEGER, name TEXT COLLATE NOCASE, target TEXT COLLATE NOCASE, value)")
    If Not CBool(Cmd(c, "SELECT count(*) FROM sqlite_master WHERE name='__files'").ExecuteScalar()) Then
      Run(c, "CREATE TABLE __files(type INTEGER, name TEXT)")
      Run(c, "INSERT INTO __files VALUES(0, @p), (1, @p1)", dataName, logName)
    End If
  End Sub

  Shared Function Cmd(c As SqliteConnection, text As String, ParamArray p As Object()) As SqliteCommand
    Dim k As New SqliteCommand(text, c)
    For i = 0 To p.Length - 1
      k.Parameters.Add(New SqliteParameter("@p" & If(i = 0, "", CStr(i)), ToDb(p(i))))
    Next
    Return k
  End Function
  Shared Function Run(c As SqliteConnection, text As String, ParamArray p As Object()) As Integer
    Using k = Cmd(c, text, p)
      Return k.ExecuteNonQuery()
    End Using
  End Function

  ''' <summary>A path as SQL Server was given it, on this machine: backslashes, no drive, under the data folder when relative.</summary>
  Shared Function FilePath(p As String) As String
    p = Regex.Replace(p.Replace("\", "/"), "^[A-Za-z]:", "")
    If Not p.StartsWith("/") Then p = Path.Combine(DataDir, p)
    Directory.CreateDirectory(Path.GetDirectoryName(p))
    Return p
  End Function

  Shared Function DbOf(name As String) As DbInfo
    Dim d As DbInfo = Nothing
    If Not Catalog.TryGetValue(name, d) Then Throw New SqlError("Database '" & name & "' does not exist. Make sure that the name is entered correctly.", 911)
    Return d
  End Function
#End Region

#Region " connection "
  ReadOnly Property Conn As SqliteConnection
    Get
      If Cn Is Nothing Then
        Dim d = DbOf(Db), m = If(Db.ToLowerInvariant() = "master", "main", "mst")
        Cn = OpenFile(d.DataPath, True)
        If m = "mst" Then Run(Cn, "ATTACH DATABASE @p AS mst", Catalog("master").DataPath)
        ' Every database shows state 0 (ONLINE), and these views carry only the listed columns,
        ' unlike SQL Server's catalog views, which have many more.
        Run(Cn, "CREATE TEMP VIEW ""sys.databases"" AS SELECT name, database_id, compatibility_level, collation_name, 0 AS state, 'ONLINE' AS state_desc FROM " & m & ".databases")
        Run(Cn, "CREATE TEMP VIEW sysdatabases AS SELECT name, database_id AS dbid, data_path AS filename FROM " & m & ".databases")
        Run(Cn, "CREATE TEMP VIEW ""sys.database_files"" AS SELECT 0 AS type, data_name AS name, data_path AS physical_name FROM " & m & ".databases WHERE name='" & d.Name.Replace("'", "''") & "' UNION ALL SELECT 1, log_name, log_path FROM " & m & ".databases WHERE name='" & d.Name.Replace("'", "''") & "'")
        ' Every property shows major_id and minor_id 0, even one stored with a target (class 1).
        ' In SQL Server those carry the ids of the object and column.
        Run(Cn, "CREATE TEMP VIEW ""sys.extended_properties"" AS SELECT class, 0 AS major_id, 0 AS minor_id, name, value FROM main.__props")
        Dim pages = Function(f As String) (New FileInfo(f).Length + 8191) \ 8192
        ' Log files are kept as empty files, so every log shows size 0. SQL Server reports the
        ' log's real allocated pages.
        Run(Cn, "CREATE TEMP VIEW ""sys.master_files"" AS " & String.Join(" UNION ALL ", Catalog.Values.ToList().Select(Function(x) String.Format("SELECT {0} AS database_id, 0 AS type, {1} AS size UNION ALL SELECT {0}, 1, {2}", x.Id, pages(x.DataPath), pages(x.LogPath)))))
        Schemas.Clear()
        Using r = Cmd(Cn, "SELECT lower(name) FROM __schemas").ExecuteReader()
          While r.Read() : Schemas.Add(r.GetString(0)) : End While
        End Using
      End If
      Return Cn
    End Get
  End Property

  Sub CloseConn()
    If Cn IsNot Nothing Then Cn.Dispose() : Cn = Nothing
  End Sub

  ''' <summary>Called after each request: the file is held only while a transaction is open.</summary>
  Sub EndRequest()
    If TranCount = 0 Then CloseConn()
  End Sub

  Sub Reset()
    If TranCount > 0 Then Try : Run(Conn, "ROLLBACK") : Catch : End Try
    TranCount = 0 : CloseConn() : Db = LoginDb
  End Sub

  Sub UseDb(name As String)
    Dim d = DbOf(name)
    If TranCount > 0 Then Throw New SqlError("USE is not allowed in a transaction here.")
    Dim old = Db
    CloseConn() : Db = d.Name
    Out.EnvChange(1, d.Name, old)
  End Sub
#End Region

#Region " values and result sets "
  Public Shared Function ToDb(v As Object) As Object
    If v Is Nothing Then Return DBNull.Value
    If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
    If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff")
    If TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Byte Then Return CLng(v)
    If TypeOf v Is Decimal OrElse TypeOf v Is Single Then Return CDbl(v)
    Return v
  End Function

  Public Shared Function Str(v As Object) As String
    If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
    If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff")
    If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
    Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
  End Function

  Shared ReadOnly DateLike As New Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d(\.\d+)?)?)?$")

  ''' <summary>Runs translated SQL with the variables it names; returns columns and rows (columns Nothing for other statements).</summary>
  Function Query(toks As List(Of Tok), ByRef cols As List(Of Col), ByRef rows As List(Of Object())) As Integer
    Dim tc As New List(Of Boolean), cn = Conn ' opened first: it loads the schemas of a database just changed to
    Dim text = Translate(toks, Schemas, tc)
    Using k As New SqliteCommand(text, cn)
      For Each v In toks.Where(Function(x) x.Kind = "V"c).Select(Function(x) x.Text.ToLowerInvariant()).Distinct()
        If Not Vars.ContainsKey(v) Then Throw New SqlError("Must declare the scalar variable """ & v & """.", 137)
        k.Parameters.Add(New SqliteParameter(v, ToDb(Vars(v))))
      Next
      Using r = k.ExecuteReader()
        If r.FieldCount = 0 Then cols = Nothing : Return r.RecordsAffected
        rows = New List(Of Object())
        While r.Read()
          Dim a(r.FieldCount - 1) As Object
          For i = 0 To a.Length - 1
            Try
              a(i) = r.GetValue(i)
            Catch
              a(i) = r.GetString(i)
            End Try
          Next
          rows.Add(a)
        End While
        cols = New List(Of Col)
        For i = 0 To r.FieldCount - 1
          Dim decl = If(r.GetDataTypeName(i), "").ToLowerInvariant(), ix = i
          Dim vals = rows.Select(Function(x) x(ix)).Where(Function(x) x IsNot Nothing AndAlso Not TypeOf x Is DBNull).ToList()
          Dim kind As String
          If vals.Count = 0 Then
            kind = If(decl.Contains("bigint"), "bigint", If(decl.Contains("smallint"), "smallint", If(decl.Contains("int"), "int", If(decl = "bit", "bit", If(decl.Contains("date"), "datetime", "nvarchar")))))
          ElseIf vals.All(Function(x) TypeOf x Is Boolean) Then
            kind = "bit"
          ElseIf vals.All(Function(x) TypeOf x Is Short OrElse TypeOf x Is Byte) Then
            kind = "smallint"
          ElseIf vals.All(Function(x) TypeOf x Is Short OrElse TypeOf x Is Byte OrElse TypeOf x Is Integer OrElse TypeOf x Is Long) Then
            kind = If(Not decl.Contains("bigint") AndAlso vals.All(Function(x) CLng(x) >= Integer.MinValue AndAlso CLng(x) <= Integer.MaxValue), "int", "bigint")
          ElseIf vals.All(Function(x) TypeOf x Is Double OrElse TypeOf x Is Decimal OrElse TypeOf x Is Single OrElse TypeOf x Is Long) Then
            kind = "float"
          ElseIf vals.All(Function(x) TypeOf x Is DateTime) Then
            kind = "datetime"
          ElseIf vals.All(Function(x) TypeOf x Is Byte()) Then
            kind = "varbinary"
          ElseIf Not (i < tc.Count AndAlso tc(i)) AndAlso Not decl.Contains("char") AndAlso vals.All(Function(x) TypeOf x Is String AndAlso DateLike.IsMatch(CStr(x))) Then
            kind = "datetime"
            For Each row In rows
              If TypeOf row(i) Is String Then row(i) = DateTime.Parse(CStr(row(i)), Globalization.CultureInfo.InvariantCulture)
            Next
          Else
            kind = "nvarchar"
          End If
          cols.Add(New Col(r.GetName(i), kind))
        Next
        Return rows.Count
      End Using
    End Using
  End Function

  Function DoneTok() As Byte
    Return If(ProcDepth > 0 OrElse InRpc, CByte(&HFF), CByte(&HFD))
  End Function

  Sub Emit(cols As List(Of Col), rows As List(Of Object()))
    Out.Result(cols, rows)
    Out.Done(DoneTok(), &H11, &HC1, rows.Count)
  End Sub

  ''' <summary>The value of an expression (a SELECT of it).</summary>
  Function Eval(toks As List(Of Tok)) As Object
    If toks.Count = 1 Then
      Select Case toks(0).Kind
        Case "S"c : Return toks(0).Text
        Case "N"c : If Not toks(0).Text.Contains(".") Then Return CLng(toks(0).Text)
        Case "V"c : If Vars.ContainsKey(toks(0).Text.ToLowerInvariant()) Then Return Vars(toks(0).Text.ToLowerInvariant())
        Case Else : If toks(0).Up = "NULL" Then Return Nothing
      End Select
    End If
    Dim cols As List(Of Col) = Nothing, rows As List(Of Object()) = Nothing
    Dim q As New List(Of Tok) From {New Tok("W"c, "SELECT")}
    q.AddRange(toks)
    Query(q, cols, rows)
    If rows.Count = 0 OrElse TypeOf rows(0)(0) Is DBNull Then Return Nothing
    Return rows(0)(0)
  End Function

  Function Truth(cond As List(Of Tok)) As Boolean
    Dim q As New List(Of Tok) From {New Tok("W"c, "CASE"), New Tok("W"c, "WHEN"), New Tok("P"c, "(")}
    q.AddRange(cond)
    q.AddRange(Lex(") THEN 1 ELSE 0 END"))
    Return CLng(Eval(q)) = 1
  End Function
#End Region

#Region " statements "
  Sub ExecBatch(text As String, vars As Dictionary(Of String, Object))
    Frames.Push(vars)
    Try
      ExecList(Parse(text))
    Finally
      Frames.Pop()
    End Try
  End Sub

  ''' <summary>Runs statements; returns "R" on RETURN, "" otherwise.</summary>
  Function ExecList(list As List(Of Stmt)) As String
    For Each s In list
      Dim r = Exec(s)
      If r <> "" Then Return r
    Next
    Return ""
  End Function

  Function Exec(s As Stmt) As String
    Select Case s.Kind
      Case "B" : Return ExecList(s.Body)
      Case "I"
        If Truth(s.Cond) Then Return Exec(s.Body(0))
        If s.Other IsNot Nothing Then Return Exec(s.Other)
        Return ""
    End Select
    Dim t = s.Toks, u = t(0).Up, n1 = If(t.Count > 1, t(1).Up, "")
    Dim cols As List(Of Col) = Nothing, rows As List(Of Object()) = Nothing
    Select Case u
      Case "SELECT"
        Query(t, cols, rows)
        Emit(cols, rows)
      Case "INSERT", "UPDATE", "DELETE"
        Dim n = Query(t, cols, rows)
        Out.Done(DoneTok(), &H11, If(u = "INSERT", &HC3, If(u = "UPDATE", &HC5, &HC4)), n)
      Case "CREATE" : Create(s)
      Case "ALTER" : Alter(s)
      Case "DROP" : Drop(t)
      Case "EXEC", "EXECUTE" : ExecProcStmt(t)
      ' Every SET statement is ignored here, including SET @variable = value. SQL Server would
      ' assign the variable and apply options such as NOCOUNT.
      Case "SET" ' SET IDENTITY_INSERT: SQLite takes explicit values in an identity column anyway
      Case "RETURN"
        If t.Count > 1 Then ReturnValue = CInt(Eval(t.GetRange(1, t.Count - 1)))
        Return "R"
      Case "BEGIN"
        If TranCount = 0 Then Run(Conn, "BEGIN")
        TranCount += 1
      Case "COMMIT"
        If TranCount = 0 Then Throw New SqlError("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902)
        TranCount -= 1
        If TranCount = 0 Then Run(Conn, "COMMIT")
      Case "ROLLBACK"
        If TranCount = 0 Then Throw New SqlError("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903)
        Run(Conn, "ROLLBACK") : TranCount = 0
      Case "USE" : UseDb(t(1).Text)
      Case "BACKUP" : Backup(t)
      Case "RESTORE" : Restore(t)
      Case "DBCC" : Dbcc(t)
      Case Else
        Throw New SqlError("Incorrect syntax near '" & t(0).Text & "'.", 102)
    End Select
    Return ""
  End Function

  ''' <summary>Index of the comma (at depth 0) ending the argument that starts at i, or the end.</summary>
  Function Arg(t As List(Of Tok), i As Integer) As Integer
    Dim d = 0
    While i < t.Count
      If t(i).Is("(") Then d += 1
      If t(i).Is(")") Then d -= 1 : If d < 0 Then Return i
      If d = 0 AndAlso t(i).Is(",") Then Return i
      i += 1
    End While
    Return i
  End Function

  ''' <summary>The (dbo-less) name starting at i; i moves past it.</summary>
  Function NameAt(t As List(Of Tok), ByRef i As Integer) As String
    Dim parts As New List(Of String) From {t(i).Text}
    i += 1
    While i + 1 < t.Count AndAlso t(i).Is(".") AndAlso t(i + 1).IsName
      parts.Add(t(i + 1).Text) : i += 2
    End While
    If parts.Count > 1 AndAlso parts(parts.Count - 2).ToLowerInvariant() = "dbo" Then parts.RemoveRange(0, parts.Count - 1)
    Return String.Join(".", parts)
  End Function

  Sub Create(s As Stmt)
    Dim t = s.Toks, i = 1
    Dim what = t(i).Up
    Select Case what
      Case "DATABASE" : CreateDatabase(t)
      Case "SCHEMA"
        Run(Conn, "INSERT INTO __schemas VALUES(@p)", t(2).Text) : Schemas.Add(t(2).Text.ToLowerInvariant())
      Case "PROC", "PROCEDURE" : SaveProc(s)
      Case "VIEW"
        Dim k = i + 1, name = NameAt(t, k)
        Run(Conn, "CREATE VIEW " & Translate(t.GetRange(i + 1, k - i - 1), Schemas) & " AS " & Translate(t.GetRange(k + 1, t.Count - k - 1), Schemas))
      Case "TABLE" : CreateTable(t)
      Case Else : Throw New SqlError("CREATE " & what & " is not supported by this server.")
    End Select
  End Sub

  ''' <summary>A column definition for SQLite: identity becomes INTEGER PRIMARY KEY AUTOINCREMENT, text columns compare without case.</summary>
  Function ColumnDef(c As List(Of Tok), ByRef identity As Boolean, ByRef seed As Long) As List(Of Tok)
    Dim r As New List(Of Tok) From {c(0)}
    If c.Count = 1 Then Return r
    Dim ty = c(1).Text.ToLowerInvariant(), i = 2
    r.Add(New Tok("W"c, c(1).Text))
    If i < c.Count AndAlso c(i).Is("(") Then
      Dim e = Close(c, i)
      ' a computed column (name AS (expr)) joins its texts with ||: SQLite lets no function of ours into it
      If ty = "as" Then r.AddRange(c.GetRange(i, e - i + 1).Select(Function(x) If(x.Is("+"), New Tok("P"c, "||"), x)))
      If ty <> "as" AndAlso c(i + 1).Text.ToLowerInvariant() <> "max" Then r.AddRange(c.GetRange(i, e - i + 1))
      i = e + 1
    End If
    ' Text columns always compare without case, and a COLLATE clause is dropped below. SQL Server
    ' compares by the column's or database's collation, which may be case-sensitive.
    If ty.Contains("char") OrElse ty.Contains("text") OrElse ty = "sysname" Then r.AddRange(Lex("COLLATE NOCASE"))
    While i < c.Count
      Dim u = c(i).Up
      If u = "IDENTITY" Then
        identity = True : r = New List(Of Tok) From {c(0)} : r.AddRange(Lex("INTEGER PRIMARY KEY AUTOINCREMENT"))
        If i + 1 < c.Count AndAlso c(i + 1).Is("(") Then seed = CLng(c(i + 2).Text) : i = Close(c, i + 1)
      ElseIf u = "COLLATE" Then
        i += 1
      ElseIf u = "PRIMARY" AndAlso identity Then
        i += 1
      ElseIf u = "NOT" AndAlso i + 1 < c.Count AndAlso c(i + 1).Up = "FOR" Then
        i += 2
      ElseIf u = "DEFAULT" AndAlso i + 1 < c.Count AndAlso Not c(i + 1).Is("(") Then
        Dim e = If(i + 2 < c.Count AndAlso c(i + 2).Is("("), Close(c, i + 2), i + 1)
        r.Add(c(i)) : r.Add(New Tok("P"c, "(")) : r.AddRange(c.GetRange(i + 1, e - i)) : r.Add(New Tok("P"c, ")"))
        i = e
      ElseIf Not c(i).Is("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE") Then
        r.Add(c(i))
      End If
      i += 1
    End While
    Return r
  End Function

  Sub CreateTable(t As List(Of Tok))
    Dim i = 2, name = NameAt(t, i)
    Dim e = Close(t, i), items As New List(Of List(Of Tok)), k = i + 1
    While k < e
      Dim f = Arg(t, k)
      items.Add(t.GetRange(k, f - k)) : k = f + 1
    End While
    Dim identity = False, seed = 1L, defs As New List(Of Tok)
    For Each it In items
      If it(0).Is("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Continue For
      defs.Add(New Tok("P"c, ",")) : defs.AddRange(ColumnDef(it, identity, seed))
    Next
    For Each it In items
      If Not it(0).Is("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Continue For
      Dim c = it.Where(Function(x) Not x.Is("CLUSTERED", "NONCLUSTERED")).ToList()
      Dim p = c.FindIndex(Function(x) x.Is("PRIMARY"))
      If p >= 0 AndAlso identity Then c(p) = New Tok("W"c, "UNIQUE") : c.RemoveAt(p + 1)
      Dim w = c.FindIndex(Function(x) x.Is("WITH"))
      If w > 0 Then c.RemoveRange(w, Close(c, w + 1) - w + 1)
      defs.Add(New Tok("P"c, ",")) : defs.AddRange(c)
    Next
    defs(0) = New Tok("P"c, "(") : defs.Add(New Tok("P"c, ")"))
    defs.InsertRange(0, t.GetRange(0, i))
    Run(Conn, Translate(defs, Schemas))
    If seed <> 1 Then Run(Conn, "INSERT INTO sqlite_sequence(name, seq) VALUES(@p, @p1)", Translate(t.GetRange(2, i - 2), Schemas).Trim(""""c), seed - 1)
  End Sub

  Sub Alter(s As Stmt)
    Dim t = s.Toks, what = t(1).Up
    Select Case what
      Case "DATABASE"
        Dim d = DbOf(t(2).Text), k = t.FindIndex(Function(x) x.Is("COMPATIBILITY_LEVEL"))
        If k > 0 Then
          d.Compat = CInt(t(k + 2).Text) : SaveDb(d)
        ElseIf Not t.Exists(Function(x) x.Is("SINGLE_USER", "MULTI_USER")) Then
          Throw New SqlError("This ALTER DATABASE form is not supported by this server.")
        End If
      ' Every ALTER TABLE form is accepted and ignored, including ADD or DROP of a column, which
      ' SQL Server would apply.
      Case "TABLE" ' ENABLE/DISABLE TRIGGER ALL: SQLite keeps no triggers to change here.
      Case Else : Throw New SqlError("ALTER " & what & " is not supported by this server.")
    End Select
  End Sub

  Sub Drop(t As List(Of Tok))
    Dim what = t(1).Up, i = 2
    If t(2).Is("IF") Then i = 4
    Select Case what
      Case "DATABASE"
        Dim d = DbOf(t(i).Text)
        If d.Name.ToLowerInvariant() = "master" OrElse String.Equals(Db, d.Name, StringComparison.OrdinalIgnoreCase) Then Throw New SqlError("Cannot drop database """ & d.Name & """ because it is currently in use.", 3702)
        SaveDb(d, True)
        File.Delete(d.DataPath) : File.Delete(d.LogPath)
      Case "PROC", "PROCEDURE"
        Dim name = NameAt(t, i)
        If Run(Conn, "DELETE FROM __procs WHERE name=@p", name) = 0 AndAlso i = 2 Then Throw New SqlError("Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.", 3701)
      Case Else
        Run(Conn, Translate(t, Schemas))
    End Select
  End Sub
#End Region

#Region " procedures "
  Sub SaveProc(s As Stmt)
    Dim i = 2, name = NameAt(s.Toks, i)
    Dim exists = CLng(Cmd(Conn, "SELECT count(*) FROM __procs WHERE name=@p", name).ExecuteScalar()) > 0
    If exists Then Throw New SqlError("There is already an object named '" & name & "' in the database.", 2714)
    Run(Conn, "INSERT OR REPLACE INTO __procs VALUES(@p, @p1)", name, s.Raw)
  End Sub

  Sub ExecProcStmt(t As List(Of Tok))
    Dim i = 1
    Dim name = NameAt(t, i)
    Dim pos As New List(Of Object), named As New Dictionary(Of String, Object)
    While i < t.Count
      Dim e = Arg(t, i), a = t.GetRange(i, e - i)
      i = e + 1
      If a.Count > 0 AndAlso a.Last().Is("OUTPUT", "OUT") Then a.RemoveAt(a.Count - 1)
      If a.Count > 2 AndAlso a(0).Kind = "V"c AndAlso a(1).Is("=") Then
        named(a(0).Text.ToLowerInvariant()) = If(a(2).Is("DEFAULT"), Nothing, Eval(a.GetRange(2, a.Count - 2)))
      Else
        pos.Add(Eval(a))
      End If
    End While
    CallProc(name, pos, named)
  End Sub

  ''' <summary>Runs a system procedure or a stored one with its arguments; returns its return value.</summary>
  Function CallProc(name As String, pos As List(Of Object), named As Dictionary(Of String, Object)) As Integer
    Select Case name.ToLowerInvariant()
      Case "sp_executesql"
        ' The parameter declaration list (the second positional argument) is ignored, and each
        ' named argument becomes a variable of the batch. SQL Server declares the variables from
        ' that list and checks the arguments against it.
        ExecBatch(Str(pos(0)), named) : Return 0
      Case "sp_addextendedproperty", "sp_updateextendedproperty"
        Dim p = ArgsOf(pos, named, "@name", "@value", "@level0type", "@level0name", "@level1type", "@level1name", "@level2type", "@level2name")
        Dim target = String.Join(".", p.Skip(2).Where(Function(x) x IsNot Nothing).Select(Function(x) Str(x)))
        Dim cls = If(target = "", 0, 1), pn = Str(p(0))
        Dim has = CLng(Cmd(Conn, "SELECT count(*) FROM __props WHERE class=@p AND name=@p1 AND target=@p2", cls, pn, target).ExecuteScalar()) > 0
        If name.ToLowerInvariant().StartsWith("sp_add") Then
          If has Then Throw New SqlError("Property cannot be added. Property '" & pn & "' already exists for 'object specified'.", 15233)
          Run(Conn, "INSERT INTO __props VALUES(@p, @p1, @p2, @p3)", cls, pn, target, p(1))
        Else
          If Not has Then Throw New SqlError("Property cannot be updated or deleted. Property '" & pn & "' does not exist for 'object specified'.", 15217)
          Run(Conn, "UPDATE __props SET value=@p3 WHERE class=@p AND name=@p1 AND target=@p2", cls, pn, target, p(1))
        End If
        Return 0
      ' Answers with four fixed rows whatever is asked. SQL Server's xp_msver lists many more
      ' properties of the running server and can be filtered by a property name.
      Case "xp_msver"
        Dim cols As New List(Of Col) From {New Col("Index", "smallint"), New Col("Name", "nvarchar"), New Col("Internal_Value", "int"), New Col("Character_Value", "nvarchar")}
        Dim rows As New List(Of Object()) From {
          New Object() {1S, "ProductName", Nothing, "Microsoft SQL Server"},
          New Object() {2S, "ProductVersion", 983040, "15.0.2000.5"},
          New Object() {3S, "Language", 1033, "English (United States)"},
          New Object() {4S, "Platform", Nothing, "NT x64"}}
        Emit(cols, rows) : Return 0
      Case "sp_detach_db"
        Dim p = ArgsOf(pos, named, "@dbname")
        Dim d = DbOf(Str(p(0)))
        If String.Equals(Db, d.Name, StringComparison.OrdinalIgnoreCase) Then Throw New SqlError("Cannot detach the database '" & d.Name & "' because it is currently in use.", 3703)
        SaveDb(d, True) : Return 0
      Case "sp_msforeachdb"
        ' The command runs here once for each database, ? standing for its name; [?].sys.extended_properties is that database's.
        For Each d In Catalog.Values.ToList()
          Dim own = String.Equals(d.Name, Db, StringComparison.OrdinalIgnoreCase)
          If Not own Then Run(Conn, "ATTACH DATABASE @p AS foreachdb", d.DataPath)
          Run(Conn, "CREATE TEMP VIEW ""foreachdb.sys.extended_properties"" AS SELECT class, name, value FROM " & If(own, "main", "foreachdb") & ".__props")
          Try
            ExecBatch(Str(pos(0)).Replace("[?].sys.extended_properties", "[foreachdb.sys.extended_properties]").Replace("?", d.Name), New Dictionary(Of String, Object))
          Finally
            Run(Conn, "DROP VIEW ""foreachdb.sys.extended_properties""")
            If Not own Then Run(Conn, "DETACH DATABASE foreachdb")
          End Try
        Next
        Return 0
      Case "sp_depends" : Depends(Str(ArgsOf(pos, named, "@objname")(0))) : Return 0
      Case "tsqlt.run" : TestRun(Str(ArgsOf(pos, named, "@testname")(0))) : Return 0
    End Select
    Dim body = Cmd(Conn, "SELECT body FROM __procs WHERE name=@p", name).ExecuteScalar()
    If body Is Nothing OrElse TypeOf body Is DBNull Then Throw New SqlError("Could not find stored procedure '" & name & "'.", 2812)
    Dim src = CStr(body), t = Lex(src), i = 2
    NameAt(t, i)
    If i < t.Count AndAlso t(i).Is("(") Then i += 1
    Dim frame As New Dictionary(Of String, Object), n = 0
    While i < t.Count AndAlso t(i).Kind = "V"c
      Dim pn = t(i).Text.ToLowerInvariant(), e = Arg(t, i), eq = t.FindIndex(i, e - i, Function(x) x.Is("="))
      Dim endAs = t.FindIndex(i, Function(x) x.Is("AS") OrElse x.Is("WITH"))
      If endAs >= 0 AndAlso endAs < e Then e = endAs
      If eq > 0 AndAlso eq < e Then
        Dim dv = t.GetRange(eq + 1, e - eq - 1).Where(Function(x) Not x.Is("OUTPUT", "OUT", "READONLY", ")")).ToList()
        Frames.Push(frame) : frame(pn) = Eval(dv) : Frames.Pop()
      End If
      If named.ContainsKey(pn) Then
        frame(pn) = named(pn)
      ElseIf n < pos.Count Then
        frame(pn) = pos(n)
      ElseIf Not (eq > 0 AndAlso eq < e) Then
        Throw New SqlError("Procedure or function '" & name & "' expects parameter '" & pn & "', which was not supplied.", 201)
      End If
      n += 1
      i = e
      If i < t.Count AndAlso t(i).Is(",") Then i += 1
    End While
    While Not t(i).Is("AS") : i += 1 : End While
    ProcDepth += 1 : ReturnValue = 0
    Frames.Push(frame)
    Try
      ExecList(Parse(src.Substring(t(i).Pos + 2)))
    Finally
      Frames.Pop() : ProcDepth -= 1
    End Try
    Return ReturnValue
  End Function

  Shared Function ArgsOf(pos As List(Of Object), named As Dictionary(Of String, Object), ParamArray names As String()) As Object()
    Dim r(names.Length - 1) As Object
    For i = 0 To names.Length - 1
      If i < pos.Count Then r(i) = pos(i)
      If named.ContainsKey(names(i)) Then r(i) = named(names(i))
    Next
    Return r
  End Function

  ''' <summary>sp_depends: the objects the name uses, then the objects that use it.</summary>
  Sub Depends(name As String)
    Dim objs As New List(Of String())
    ' Dependencies are found by the name appearing in an object's definition text. Each row
    ' reports updated "no", selected "yes" and no column, unlike SQL Server, which uses its
    ' recorded dependencies with per-column flags.
    Using r = Cmd(Conn, "SELECT name, CASE type WHEN 'view' THEN 'view' ELSE 'user table' END, sql FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE '\_\_%' ESCAPE '\' AND name NOT LIKE 'sqlite%' UNION ALL SELECT name, 'stored procedure', body FROM __procs").ExecuteReader()
      While r.Read() : objs.Add(New String() {r.GetString(0), r.GetString(1), r.GetString(2)}) : End While
    End Using
    Dim key = name.Split("."c).Last().Trim("["c, "]"c)
    Dim self = objs.FirstOrDefault(Function(o) String.Equals(o(0).Split("."c).Last(), key, StringComparison.OrdinalIgnoreCase))
    If self Is Nothing Then Throw New SqlError("The object '" & name & "' does not exist in database '" & Db & "' or is invalid for this operation.", 15009)
    Dim uses = Function(text As String, n As String) Regex.IsMatch(text, "(?<![\w@#])" & Regex.Escape(n.Split("."c).Last()) & "(?!\w)", RegexOptions.IgnoreCase)
    Dim q = Function(o As String()) If(o(0).Contains("."), o(0), "dbo." & o(0))
    Dim first = objs.Where(Function(o) o IsNot self AndAlso uses(self(2), o(0))).Select(Function(o) New Object() {q(o), o(1), "no", "yes", Nothing}).ToList()
    Emit(New List(Of Col) From {New Col("name", "nvarchar"), New Col("type", "nvarchar"), New Col("updated", "nvarchar"), New Col("selected", "nvarchar"), New Col("column", "nvarchar")}, first)
    Dim second = objs.Where(Function(o) o IsNot self AndAlso uses(o(2), key)).Select(Function(o) New Object() {q(o), o(1)}).ToList()
    Emit(New List(Of Col) From {New Col("name", "nvarchar"), New Col("type", "nvarchar")}, second)
  End Sub

  ''' <summary>tSQLt.Run 'class' or 'class.[test]': each test runs in a rolled-back savepoint; results go to tSQLt.TestResult.</summary>
  Sub TestRun(what As String)
    Dim parts = what.Split(New Char() {"."c}, 2).Select(Function(x) x.Trim().Trim("["c, "]"c)).ToArray()
    Run(Conn, "CREATE TABLE IF NOT EXISTS ""tSQLt.TestResult""(Id INTEGER PRIMARY KEY AUTOINCREMENT, Class TEXT, TestCase TEXT, TranName TEXT, Result TEXT, Msg TEXT)")
    Run(Conn, "DELETE FROM ""tSQLt.TestResult""")
    Dim tests As New List(Of String)
    Using r = Cmd(Conn, "SELECT name FROM __procs WHERE name LIKE @p ORDER BY name", parts(0) & ".test%").ExecuteReader()
      While r.Read() : tests.Add(r.GetString(0)) : End While
    End Using
    If parts.Length > 1 Then tests = tests.Where(Function(x) String.Equals(x.Substring(parts(0).Length + 1), parts(1), StringComparison.OrdinalIgnoreCase)).ToList()
    If tests.Count = 0 Then Throw New SqlError("Test '" & what & "' does not exist.")
    Dim failed = 0
    For Each tst In tests
      Dim msg As String = Nothing
      Run(Conn, "SAVEPOINT tsqlt")
      Try
        CallProc(tst, New List(Of Object), New Dictionary(Of String, Object))
      Catch ex As Exception
        msg = ex.Message : failed += 1
        Out.Message(True, 0, 0, "[" & parts(0) & "].[" & tst.Substring(parts(0).Length + 1) & "] failed: " & msg)
      End Try
      Run(Conn, "ROLLBACK TO tsqlt") : Run(Conn, "RELEASE tsqlt")
      Run(Conn, "INSERT INTO ""tSQLt.TestResult""(Class, TestCase, TranName, Result, Msg) VALUES(@p, @p1, '', @p2, @p3)", parts(0), tst.Substring(parts(0).Length + 1), If(msg Is Nothing, "Success", "Failure"), msg)
    Next
    Dim summary = String.Format("Test Case Summary: {0} test case(s) executed, {1} succeeded, {2} failed, 0 errored.", tests.Count, tests.Count - failed, failed)
    If failed > 0 Then Throw New SqlError(summary)
    Out.Message(True, 0, 0, summary)
  End Sub
#End Region

#Region " databases, backup, restore "
  Function Opt(t As List(Of Tok), word As String, Optional from As Integer = 0) As String
    For i = from To t.Count - 3
      If t(i).Is(word) AndAlso t(i + 1).Is("=") Then Return t(i + 2).Text
    Next
    Return Nothing
  End Function

  Sub CreateDatabase(t As List(Of Tok))
    Dim name = t(2).Text, logAt = t.FindIndex(Function(x) x.Is("LOG"))
    If Catalog.ContainsKey(name) Then Throw New SqlError("Database '" & name & "' already exists. Choose a different database name.", 1801)
    ' A new database gets compatibility level 150 and collation Czech_CI_AS unless COLLATE is
    ' given. SQL Server takes these from the model database and the server collation.
    Dim d As New DbInfo With {.Name = name, .Compat = 150, .Collation = "Czech_CI_AS", .Id = Catalog.Values.Max(Function(x) x.Id) + 1}
    d.DataPath = FilePath(If(Opt(t, "FILENAME"), name & ".mdf"))
    Dim c = t.FindIndex(Function(x) x.Is("COLLATE"))
    If c > 0 Then d.Collation = t(c + 1).Text
    If t.Exists(Function(x) x.Is("ATTACH")) Then
      Using f = OpenFile(d.DataPath, True)
        Using r = Cmd(f, "SELECT name FROM __files ORDER BY type").ExecuteReader()
          r.Read() : d.DataName = r.GetString(0) : r.Read() : d.LogName = r.GetString(0)
        End Using
      End Using
      ' With FOR ATTACH, a log file named in the statement is not used: the log is always
      ' name_log.ldf beside the data file, whereas SQL Server attaches the log file given.
      d.LogPath = Path.Combine(Path.GetDirectoryName(d.DataPath), name & "_log.ldf")
    Else
      If File.Exists(d.DataPath) Then Throw New SqlError("Cannot create file '" & d.DataPath & "' because it already exists.", 5170)
      d.DataName = If(Opt(t, "NAME"), name)
      d.LogName = If(If(logAt > 0, Opt(t, "NAME", logAt), Nothing), name & "_log")
      d.LogPath = FilePath(If(If(logAt > 0, Opt(t, "FILENAME", logAt), Nothing), name & "_log.ldf"))
      Using f = OpenFile(d.DataPath, False)
        NewDbTables(f, d.DataName, d.LogName)
      End Using
    End If
    If Not File.Exists(d.LogPath) Then File.WriteAllBytes(d.LogPath, New Byte() {})
    SaveDb(d)
  End Sub

  Sub Backup(t As List(Of Tok))
    Dim d = DbOf(t(2).Text), target = FilePath(Opt(t, "DISK"))
    ' An existing backup file is deleted and replaced. By default (NOINIT), SQL Server appends the
    ' new backup set to the existing media.
    If File.Exists(target) Then File.Delete(target)
    Using c = OpenFile(d.DataPath, True)
      Run(c, "VACUUM INTO @p", target)
    End Using
    Out.Message(True, 3014, 0, "BACKUP DATABASE successfully processed.")
  End Sub

  Function BackupFiles(file As String) As List(Of Object())
    Dim r As New List(Of Object())
    Using c = OpenFile(file, True)
      Using k = Cmd(c, "SELECT name, type FROM __files ORDER BY type").ExecuteReader()
        While k.Read() : r.Add(New Object() {k.GetString(0), k.GetInt64(1)}) : End While
      End Using
    End Using
    Return r
  End Function

  Sub Restore(t As List(Of Tok))
    Dim bak = FilePath(Opt(t, "DISK")), files = BackupFiles(bak)
    If t(1).Is("FILELISTONLY") Then
      Dim cols As New List(Of Col) From {New Col("LogicalName", "nvarchar"), New Col("PhysicalName", "nvarchar"), New Col("Type", "nvarchar"), New Col("FileGroupName", "nvarchar"), New Col("Size", "bigint"), New Col("MaxSize", "bigint"), New Col("FileId", "bigint")}
      Dim len = New FileInfo(bak).Length
      ' Only seven columns are returned, with an empty PhysicalName. SQL Server's RESTORE
      ' FILELISTONLY returns many more columns and the original physical paths.
      Emit(cols, files.Select(Function(f) New Object() {f(0), "", If(CLng(f(1)) = 0, "D", "L"), If(CLng(f(1)) = 0, "PRIMARY", Nothing), If(CLng(f(1)) = 0, len, 0L), 35184372080640L, CLng(f(1)) + 1}).ToList())
      Return
    End If
    Dim name = t(2).Text, d As DbInfo = Nothing
    If Not Catalog.TryGetValue(name, d) Then d = New DbInfo With {.Name = name, .Compat = 150, .Collation = "Czech_CI_AS", .Id = Catalog.Values.Max(Function(x) x.Id) + 1, .DataPath = FilePath(name & ".mdf"), .LogPath = FilePath(name & "_log.ldf")}
    d.DataName = CStr(files(0)(0)) : d.LogName = CStr(files(1)(0))
    For i = 0 To t.Count - 4
      If t(i).Is("MOVE") AndAlso String.Equals(t(i + 1).Text, d.DataName, StringComparison.OrdinalIgnoreCase) Then d.DataPath = FilePath(t(i + 3).Text)
      If t(i).Is("MOVE") AndAlso String.Equals(t(i + 1).Text, d.LogName, StringComparison.OrdinalIgnoreCase) Then d.LogPath = FilePath(t(i + 3).Text)
    Next
    ' Restoring the session's own current database closes its file and goes on. SQL Server refuses
    ' to restore a database that the session is using.
    If String.Equals(Db, name, StringComparison.OrdinalIgnoreCase) Then CloseConn()
    File.Copy(bak, d.DataPath, True)
    If Not IO.File.Exists(d.LogPath) Then IO.File.WriteAllBytes(d.LogPath, New Byte() {})
    SaveDb(d)
    Out.Message(True, 3014, 0, "RESTORE DATABASE successfully processed.")
  End Sub

  Sub Dbcc(t As List(Of Tok))
    Select Case t(1).Up
      Case "SHRINKDATABASE"
        Using c = OpenFile(DbOf(t(3).Text).DataPath, True)
          Run(c, "VACUUM")
        End Using
      Case "CHECKIDENT"
        Dim tbl = Translate(t.GetRange(3, 1), Schemas).Trim(""""c, "'"c), n = CLng(t(t.FindIndex(Function(x) x.Is("RESEED")) + 2).Text)
        If Run(Conn, "UPDATE sqlite_sequence SET seq=@p1 WHERE name=@p", tbl, n) = 0 Then Run(Conn, "INSERT INTO sqlite_sequence(name, seq) VALUES(@p, @p1)", tbl, n)
      Case Else : Throw New SqlError("DBCC " & t(1).Text & " is not supported by this server.")
    End Select
  End Sub
#End Region

#Region " requests "
  Sub Session(client As Net.Sockets.TcpClient)
    Out = New Tds(client.GetStream())
    Try
      Do
        Dim type As Byte, status As Byte
        Dim msg = Out.ReadMessage(type, status)
        If (status And 8) <> 0 Then Reset()
        Select Case type
          Case &H12 : Out.PreloginReply()
          Case &H10 : If Not LoginRequest(msg) Then Exit Do
          Case &H6 : Out.Done(&HFD, &H20, 0, 0) : Out.Flush()
          Case Else : Request(type, New PayloadReader(msg))
        End Select
      Loop
    Catch ex As EndOfStreamException
    Catch ex As IOException
    Finally
      Reset()
      client.Close()
    End Try
  End Sub

  Function LoginRequest(msg As Byte()) As Boolean
    Dim p As New PayloadReader(msg)
    Out.PacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(msg, 8)))
    Dim user = p.LoginField(40), pwd = p.LoginField(44, True), want = p.LoginField(68)
    If user <> Login OrElse pwd <> Password Then
      Out.Message(False, 18456, 14, "Login failed for user '" & user & "'.") : Out.Done(&HFD, 2, 0, 0) : Out.Flush()
      Return False
    End If
    If want = "" Then want = "master"
    If Not Catalog.ContainsKey(want) Then
      Out.Message(False, 4060, 11, "Cannot open database """ & want & """ requested by the login. The login failed.") : Out.Done(&HFD, 2, 0, 0) : Out.Flush()
      Return False
    End If
    LoginDb = Catalog(want).Name : Db = LoginDb
    Out.EnvChange(1, Db, "master")
    Out.EnvBytes(7, Tds.Collation, New Byte() {})
    Out.LoginAck()
    Out.EnvChange(4, CStr(Out.PacketSize), CStr(Out.PacketSize))
    Out.Done(&HFD, 0, 0, 0) : Out.Flush()
    Return True
  End Function

  Sub Request(type As Byte, p As PayloadReader)
    Dim fin As Byte = &HFD, status = 0
    Try
      p.SkipAllHeaders()
      Select Case type
        Case &H1
          InRpc = False
          ExecBatch(p.Uni((p.D.Length - p.P) \ 2), New Dictionary(Of String, Object))
        Case &H3
          InRpc = True : fin = &HFE
          Dim n = p.U16(), name As String
          If n = &HFFFF Then
            n = p.U16()
            ' Only the special procedure id 10 (sp_executesql) is accepted. SQL Server also
            ' accepts the other special ids, such as sp_prepare and the cursor procedures.
            If n <> 10 Then Throw New SqlError("Procedure id " & n & " is not supported by this server.")
            name = "sp_executesql"
          Else
            name = p.Uni(n)
          End If
          p.U16()
          Dim pos As New List(Of Object), named As New Dictionary(Of String, Object)
          While p.P < p.D.Length AndAlso p.D(p.P) <> &HFF AndAlso p.D(p.P) <> &H80
            Dim pn = p.Uni(p.U8()).ToLowerInvariant()
            p.U8()
            Dim v = p.ParamValue()
            If pn = "" OrElse (name = "sp_executesql" AndAlso pos.Count < 2) Then pos.Add(v) Else named(If(pn.StartsWith("@"), pn, "@" & pn)) = v
          End While
          Dim t = Lex(name), i = 0
          Frames.Push(New Dictionary(Of String, Object))
          Try
            Out.ReturnStatus(CallProc(NameAt(t, i), pos, named))
          Finally
            Frames.Pop()
          End Try
        Case &HE
          Dim kind = p.U16(), desc = BitConverter.GetBytes(TranSeq)
          ' Only begin (5), commit (7) and rollback (8) act. Any other transaction-manager
          ' request, such as save or promote, gets a plain DONE here with nothing done.
          Select Case kind
            Case 5
              If TranCount = 0 Then Run(Conn, "BEGIN")
              TranCount += 1
              TranSeq += 1 : Out.EnvBytes(8, BitConverter.GetBytes(TranSeq), New Byte() {})
            Case 7, 8
              If TranCount > 0 Then
                TranCount = 0
                Run(Conn, If(kind = 7, "COMMIT", "ROLLBACK"))
              End If
              Out.EnvBytes(CByte(kind + 2), New Byte() {}, desc)
          End Select
      End Select
    Catch ex As Exception When TypeOf ex Is SqlError OrElse TypeOf ex Is SqliteException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
      Dim num = If(TypeOf ex Is SqlError, CType(ex, SqlError).Number, 50000)
      Out.Message(False, num, 16, If(TypeOf ex Is SqliteException, ex.Message.Replace(vbCrLf, " ").Replace(vbLf, " "), ex.Message))
      status = 2
    End Try
    ProcDepth = 0 : InRpc = False
    Out.Done(fin, status, 0, 0)
    EndRequest()
    Out.Flush()
  End Sub
#End Region
End Class

''' <summary>T-SQL + : numbers add, otherwise the texts are joined; NULL gives NULL.</summary>
<SqliteFunction(Name:="tplus", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TPlus
  Inherits SqliteFunction
  Public Overrides Function Invoke(args As Object()) As Object
    Dim a = args(0), b = args(1)
    If TypeOf a Is DBNull OrElse TypeOf b Is DBNull Then Return DBNull.Value
    If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) + CLng(b)
    If (TypeOf a Is Long OrElse TypeOf a Is Double) AndAlso (TypeOf b Is Long OrElse TypeOf b Is Double) Then Return CDbl(a) + CDbl(b)
    ' A number and a text are joined as texts here. SQL Server converts the text to the number's
    ' type by data type precedence and fails when the text is not numeric.
    Return Engine.Str(a) & Engine.Str(b)
  End Function
End Class

<SqliteFunction(Name:="tleft", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TLeft
  Inherits SqliteFunction
  Public Overrides Function Invoke(args As Object()) As Object
    If TypeOf args(0) Is DBNull Then Return DBNull.Value
    Dim s = Engine.Str(args(0))
    Return s.Substring(0, Math.Min(s.Length, CInt(args(1))))
  End Function
End Class

<SqliteFunction(Name:="tright", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class TRight
  Inherits SqliteFunction
  Public Overrides Function Invoke(args As Object()) As Object
    If TypeOf args(0) Is DBNull Then Return DBNull.Value
    Dim s = Engine.Str(args(0))
    Return s.Substring(s.Length - Math.Min(s.Length, CInt(args(1))))
  End Function
End Class
