' Stand-in for SQL Server: splits T-SQL into tokens and statements and rewrites the forms
' that SQLite lacks (see Translate).

Public Class Tok
  Public Kind As Char ' W word, Q quoted name, S string, N number, V variable, P punctuation
  Public Text As String
  Public Pos As Integer
  Sub New(k As Char, t As String, Optional p As Integer = 0)
    Kind = k : Text = t : Pos = p
  End Sub
  ReadOnly Property Up As String
    Get
      Return If(Kind = "W"c, Text.ToUpperInvariant(), "")
    End Get
  End Property
  Function [Is](ParamArray words As String()) As Boolean
    Return If(Kind = "W"c OrElse Kind = "P"c, Array.IndexOf(words, If(Kind = "W"c, Up, Text)) >= 0, False)
  End Function
  ReadOnly Property IsName As Boolean
    Get
      Return Kind = "W"c OrElse Kind = "Q"c
    End Get
  End Property
  Overrides Function ToString() As String
    Select Case Kind
      Case "S"c : Return "'" & Text.Replace("'", "''") & "'"
      Case "Q"c : Return """" & Text.Replace("""", """""") & """"
      Case "V"c : Return Text.ToLowerInvariant()
    End Select
    Return Text
  End Function
End Class

''' <summary>A parsed statement: a plain one (Toks), a block or IF/ELSE.</summary>
Public Class Stmt
  Public Kind As String ' S simple, B block, I if
  Public Toks As List(Of Tok)
  Public Cond As List(Of Tok)
  Public Body As New List(Of Stmt)
  Public Other As Stmt
  Public Raw As String
End Class

Public Module Sql
  ''' <summary>
  ''' Only these words end the statement before them, so DECLARE, PRINT, WHILE or TRUNCATE after
  ''' another statement with no semicolon is joined to it, unlike SQL Server, which treats each as a
  ''' new statement.
  ''' </summary>
  Public ReadOnly Starts As New HashSet(Of String)(Split("SELECT INSERT UPDATE DELETE CREATE ALTER DROP EXEC EXECUTE SET IF BEGIN END RETURN ELSE USE BACKUP RESTORE DBCC COMMIT ROLLBACK"))

  ' Words SQLite reserves that T-SQL lets name a column
  ReadOnly SqliteWords As New HashSet(Of String)(Split("LIMIT OFFSET GLOB REGEXP NOTNULL INDEXED RETURNING NOTHING VACUUM PRAGMA ATTACH DETACH"))

  Function Lex(s As String) As List(Of Tok)
    Dim r As New List(Of Tok), i = 0
    While i < s.Length
      Dim c = s(i), st = i
      If Char.IsWhiteSpace(c) Then
        i += 1
      ElseIf c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
        While i < s.Length AndAlso s(i) <> vbLf : i += 1 : End While
      ElseIf c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
        Dim e = s.IndexOf("*/", i + 2)
        i = If(e < 0, s.Length, e + 2)
      ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c) Then
        If c <> "'"c Then i += 1
        Dim sb As New StringBuilder
        i += 1
        Do
          If i >= s.Length Then Throw New SqlError("Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 105)
          If s(i) = "'"c Then
            If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then sb.Append("'"c) : i += 2 Else i += 1 : Exit Do
          Else
            sb.Append(s(i)) : i += 1
          End If
        Loop
        r.Add(New Tok("S"c, sb.ToString(), st))
      ElseIf c = "["c OrElse c = """"c Then
        ' An identifier opened with [ or a double quote and never closed runs to the end of the
        ' batch and is kept as a name, unlike SQL Server, which rejects the batch with an unclosed
        ' quotation mark error.
        Dim close = If(c = "["c, "]"c, """"c), sb As New StringBuilder
        i += 1
        While i < s.Length
          If s(i) = close Then
            If i + 1 < s.Length AndAlso s(i + 1) = close Then sb.Append(close) : i += 2 Else Exit While
          Else
            sb.Append(s(i)) : i += 1
          End If
        End While
        i += 1
        r.Add(New Tok("Q"c, sb.ToString(), st))
      ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "@"c Then
        i += 1
        While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_#$@".IndexOf(s(i)) >= 0) : i += 1 : End While
        r.Add(New Tok(If(c = "@"c, "V"c, "W"c), s.Substring(st, i - st), st))
      ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < s.Length AndAlso Char.IsDigit(s(i + 1))) Then
        While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "."c) : i += 1 : End While
        r.Add(New Tok("N"c, s.Substring(st, i - st), st))
      Else
        Dim two = If(i + 1 < s.Length, s.Substring(i, 2), "")
        If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||" Then i += 2 Else i += 1
        r.Add(New Tok("P"c, s.Substring(st, i - st), st))
      End If
    End While
    Return r
  End Function

  ''' <summary>Splits a batch into statements (T-SQL needs no semicolons between them).</summary>
  Function Parse(src As String) As List(Of Stmt)
    Dim t = Lex(src), i = 0, r As New List(Of Stmt)
    While i < t.Count
      If t(i).Is(";") Then i += 1 Else r.Add(ParseOne(t, i, src))
    End While
    Return r
  End Function

  Function ParseOne(t As List(Of Tok), ByRef i As Integer, src As String) As Stmt
    Dim s As New Stmt With {.Kind = "S"}
    Dim u = t(i).Up, nx = If(i + 1 < t.Count, t(i + 1).Up, "")
    If u = "IF" Then
      s.Kind = "I" : i += 1
      s.Cond = Scan(t, i, "IF")
      s.Body.Add(ParseOne(t, i, src))
      While i < t.Count AndAlso t(i).Is(";") : i += 1 : End While
      If i < t.Count AndAlso t(i).Up = "ELSE" Then i += 1 : s.Other = ParseOne(t, i, src)
      Return s
    End If
    If u = "BEGIN" AndAlso nx <> "TRAN" AndAlso nx <> "TRANSACTION" Then
      s.Kind = "B" : i += 1
      While i < t.Count AndAlso t(i).Up <> "END"
        If t(i).Is(";") Then i += 1 Else s.Body.Add(ParseOne(t, i, src))
      End While
      i += 1
      Return s
    End If
    If u = "CREATE" AndAlso (nx.StartsWith("PROC") OrElse nx = "VIEW" OrElse nx = "TRIGGER" OrElse nx = "FUNCTION") Then
      s.Raw = src.Substring(t(i).Pos)
      s.Toks = t.GetRange(i, t.Count - i) : i = t.Count
      Return s
    End If
    Dim st = i
    i += 1
    s.Toks = Scan(t, i, u)
    s.Toks.Insert(0, t(st))
    Return s
  End Function

  ''' <summary>Takes tokens up to the start of the next statement.</summary>
  Function Scan(t As List(Of Tok), ByRef i As Integer, first As String) As List(Of Tok)
    Dim r As New List(Of Tok), depth = 0, cases = 0, sawSet = False, sawSelect = False
    While i < t.Count
      Dim x = t(i), u = x.Up, prev = If(r.Count > 0, r(r.Count - 1).Up, first)
      If x.Is("(") Then depth += 1
      If x.Is(")") Then depth -= 1
      If depth = 0 AndAlso x.Is(";") Then Exit While
      If u = "CASE" Then cases += 1
      If u = "END" AndAlso cases > 0 Then
        cases -= 1
      ElseIf depth = 0 AndAlso cases = 0 AndAlso Starts.Contains(u) AndAlso first <> "EXEC-ARGS" Then
        Dim nx = If(i + 1 < t.Count, t(i + 1).Up, "")
        Dim cont = (prev = "ON" AndAlso (u = "DELETE" OrElse u = "UPDATE")) OrElse (u = "SET" AndAlso r.Count > 1 AndAlso r(r.Count - 2).Up = "ON") OrElse
          (u = "SELECT" AndAlso (prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse prev = "FOR" OrElse (first = "INSERT" AndAlso Not sawSelect))) OrElse
          (u = "SET" AndAlso ((first = "UPDATE" AndAlso Not sawSet) OrElse first = "ALTER")) OrElse
          (first = "INSERT" AndAlso (u = "EXEC" OrElse u = "EXECUTE") AndAlso Not sawSelect) OrElse
          (first = "ALTER" AndAlso u = "ROLLBACK") OrElse
          (first = "BACKUP" OrElse first = "RESTORE") AndAlso u = "ROLLBACK"
        If Not cont Then Exit While
        If u = "SET" Then sawSet = True
        If u = "SELECT" Then sawSelect = True
      End If
      r.Add(x) : i += 1
    End While
    If i < t.Count AndAlso t(i).Is(";") AndAlso first <> "IF" Then i += 1
    Return r
  End Function

  ''' <summary>Index of the parenthesis closing the one at i.</summary>
  Function Close(t As List(Of Tok), i As Integer) As Integer
    Dim d = 0
    For j = i To t.Count - 1
      If t(j).Is("(") Then d += 1
      If t(j).Is(")") Then d -= 1 : If d = 0 Then Return j
    Next
    Return t.Count - 1
  End Function

  Function Render(t As IEnumerable(Of Tok)) As String
    Return String.Join(" ", t.Select(Function(x) x.ToString()))
  End Function

  Function SqlType(t As List(Of Tok), a As Integer, b As Integer) As String
    Dim n = t(a).Text.ToLowerInvariant()
    ' The length and precision in t(a+1..b) are ignored, so CAST('abcdef' AS varchar(3)) keeps all
    ' six characters where SQL Server gives 'abc', and decimal, numeric and money become REAL, a
    ' binary float rather than SQL Server's exact decimal.
    If n.Contains("char") OrElse n.Contains("text") OrElse n = "sysname" OrElse n = "xml" OrElse n.Contains("date") OrElse n = "uniqueidentifier" Then Return "TEXT"
    If n.Contains("int") OrElse n = "bit" Then Return "INTEGER"
    Return "REAL"
  End Function

  ''' <summary>
  ''' Rewrites one statement's tokens to SQLite: schema names, catalog views, functions, CONVERT,
  ''' CAST, + on strings, DELETE/INSERT without FROM/INTO, table hints. textCols gets,
  ''' for a SELECT, which output columns were converted to text.
  ''' </summary>
  Function Translate(src As List(Of Tok), schemas As ICollection(Of String), Optional textCols As List(Of Boolean) = Nothing) As String
    Dim t As New List(Of Tok)(src)
    Dim i = 0
    ' names: schema.name -> "schema.name"; dbo. dropped; db..name / db.dbo.name -> name
    While i < t.Count
      Dim x = t(i)
      If x.IsName AndAlso i + 2 < t.Count AndAlso t(i + 1).Is(".") Then
        If t(i + 2).Is(".") AndAlso i + 3 < t.Count Then
          t.RemoveRange(i, 3) : Continue While
        End If
        If t(i + 2).IsName AndAlso i + 4 < t.Count AndAlso t(i + 3).Is(".") AndAlso t(i + 2).Text.ToLowerInvariant() = "dbo" AndAlso Engine.Catalog.ContainsKey(x.Text) Then
          t.RemoveRange(i, 4) : Continue While
        End If
        Dim sc = x.Text.ToLowerInvariant()
        If sc = "dbo" Then
          t.RemoveRange(i, 2) : Continue While
        ElseIf t(i + 2).IsName AndAlso (sc = "sys" OrElse sc = "tsqlt" OrElse schemas.Contains(sc)) AndAlso Not (i > 0 AndAlso t(i - 1).Is(".")) Then
          t(i) = New Tok("Q"c, x.Text & "." & t(i + 2).Text, x.Pos) : t.RemoveRange(i + 1, 2)
        End If
      End If
      i += 1
    End While
    For i = 0 To Integer.MaxValue - 1
      If i >= t.Count Then Exit For
      Dim u = t(i).Up, nx = If(i + 1 < t.Count, t(i + 1), New Tok("P"c, ""))
      If SqliteWords.Contains(u) Then t(i) = New Tok("Q"c, t(i).Text) : Continue For
      If Not nx.Is("(") Then
        If (u = "DELETE" AndAlso i = 0 AndAlso nx.Up <> "FROM") Then t.Insert(i + 1, New Tok("W"c, "FROM"))
        If (u = "INSERT" AndAlso i = 0 AndAlso nx.Up <> "INTO") Then t.Insert(i + 1, New Tok("W"c, "INTO"))
        Continue For
      End If
      Select Case u
        Case "ISNULL" : t(i) = New Tok("W"c, "ifnull")
        ' SQLite's length counts trailing spaces, which SQL Server's LEN leaves out, so LEN('a ')
        ' gives 2 here and 1 on SQL Server.
        Case "LEN" : t(i) = New Tok("W"c, "length")
        ' GETDATE() yields a local-time text string here, not a datetime value as on SQL Server.
        Case "GETDATE" : t(i) = New Tok("W"c, "strftime('%Y-%m-%d %H:%M:%f','now','localtime')") : t.RemoveRange(i + 1, 2)
        Case "LEFT", "RIGHT" : t(i) = New Tok("W"c, "t" & u.ToLowerInvariant())
        Case "WITH" : If i > 0 AndAlso t(i - 1).IsName Then t.RemoveRange(i, Close(t, i + 1) - i + 1) : i -= 1
        Case "CONVERT"
          ' CONVERT(type, expr[, style]) -> CAST(expr AS type)
          Dim e = Close(t, i + 1), c = i + 2
          While Not t(c).Is(",") : c += 1 : End While
          Dim ty = SqlType(t, i + 2, c - 1), d = 0, k = c + 1
          While k < e AndAlso Not (d = 0 AndAlso t(k).Is(","))
            If t(k).Is("(") Then d += 1
            If t(k).Is(")") Then d -= 1
            k += 1
          End While
          Dim expr = t.GetRange(c + 1, k - c - 1)
          t.RemoveRange(i, e - i + 1)
          expr.Insert(0, New Tok("P"c, "(")) : expr.Insert(0, New Tok("W"c, "CAST"))
          expr.Add(New Tok("W"c, "AS")) : expr.Add(New Tok("W"c, ty)) : expr.Add(New Tok("P"c, ")"))
          t.InsertRange(i, expr)
      End Select
    Next
    ' CAST(x AS type): the type to SQLite's affinity names
    For i = 0 To Integer.MaxValue - 1
      If i >= t.Count Then Exit For
      If t(i).Up = "CAST" AndAlso i + 1 < t.Count AndAlso t(i + 1).Is("(") Then
        Dim e = Close(t, i + 1), a = e
        While Not t(a).Is("AS") OrElse Close(t, i + 1) <> e : a -= 1 : End While
        Dim ty = SqlType(t, a + 1, e - 1)
        t.RemoveRange(a + 1, e - a - 1) : t.Insert(a + 1, New Tok("W"c, ty))
      End If
    Next
    Plus(t)
    If textCols IsNot Nothing AndAlso t.Count > 0 AndAlso t(0).Up = "SELECT" Then
      Dim d = 0, startItem = True
      For i = 1 To t.Count - 1
        If d = 0 AndAlso t(i).Is("FROM", "WHERE", "UNION", "ORDER", "GROUP") Then Exit For
        If startItem Then textCols.Add(t(i).Up = "CAST" AndAlso Close(t, i + 1) > 2 AndAlso t(Close(t, i + 1) - 1).Text = "TEXT") : startItem = False
        If t(i).Is("(") Then d += 1
        If t(i).Is(")") Then d -= 1
        If d = 0 AndAlso t(i).Is(",") Then startItem = True
      Next
    End If
    Return Render(t)
  End Function

  ''' <summary>Binary + becomes tplus(a, b), which joins strings and adds numbers as T-SQL does.</summary>
  Sub Plus(t As List(Of Tok))
    Dim stops = New HashSet(Of String)(Split("SELECT WHERE AND OR NOT ON AS WHEN THEN ELSE SET FROM BY HAVING VALUES RETURN IF IN IS LIKE BETWEEN DISTINCT = < > <= >= <> != , ( ) ;"))
    Dim i = 0
    While i < t.Count - 2
      i += 1
      Dim pv = t(i - 1)
      If Not t(i).Is("+") OrElse (pv.Kind = "W"c AndAlso stops.Contains(pv.Up)) OrElse (pv.Kind = "P"c AndAlso pv.Text <> ")") Then Continue While
      ' left operand
      Dim a = i - 1
      Do
        If t(a).Is(")") Then
          Dim d = 0
          Do
            If t(a).Is(")") Then d += 1
            If t(a).Is("(") Then d -= 1
            If d = 0 Then Exit Do
            a -= 1
          Loop
          If a > 0 AndAlso t(a - 1).Kind = "W"c AndAlso Not stops.Contains(t(a - 1).Up) Then a -= 1
        ElseIf t(a).Up = "END" Then
          Dim d = 0
          Do
            If t(a).Up = "END" Then d += 1
            If t(a).Up = "CASE" Then d -= 1
            If d = 0 Then Exit Do
            a -= 1
          Loop
        End If
        While a > 1 AndAlso t(a - 1).Is(".") : a -= 2 : End While
        If a > 1 AndAlso t(a - 1).Is("*", "/", "%", "-") AndAlso Not stops.Contains(If(t(a - 2).Kind = "W"c, t(a - 2).Up, If(t(a - 2).Kind = "P"c AndAlso t(a - 2).Text <> ")", "(", ""))) Then a -= 2 Else Exit Do
      Loop
      ' right operand
      Dim b = i + 1
      Do
        If t(b).Is("-") Then b += 1
        If t(b).Kind = "W"c AndAlso b + 1 < t.Count AndAlso t(b + 1).Is("(") Then b += 1
        If t(b).Is("(") Then
          b = Close(t, b)
        ElseIf t(b).Up = "CASE" Then
          Dim d = 0
          Do
            If t(b).Up = "CASE" Then d += 1
            If t(b).Up = "END" Then d -= 1
            If d = 0 Then Exit Do
            b += 1
          Loop
        End If
        While b + 2 < t.Count AndAlso t(b + 1).Is(".") : b += 2 : End While
        If b + 2 < t.Count AndAlso t(b + 1).Is("*", "/", "%") Then b += 2 Else Exit Do
      Loop
      t(i) = New Tok("P"c, ",")
      t.Insert(b + 1, New Tok("P"c, ")"))
      t.Insert(a, New Tok("P"c, "(")) : t.Insert(a, New Tok("W"c, "tplus"))
      i += 2
    End While
  End Sub
End Module
