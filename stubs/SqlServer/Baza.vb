' Stands in for SQL Server: one database (the login's Initial Catalog) kept as a SQLite file
' <data folder>/<name>.sqlite. Runs the translated statements through SQLite and tells the
' SQL Server type of every result column (from the declared column type or from the values).

Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite
Imports SQLitePCL

Public Enum SqlKind
    Int1
    Int2
    Int4
    Int8
    Bit
    Money
    Dec
    Float
    Real
    DateTime
    NVarChar
    VarBinary
End Enum

Public Class ColInfo
    Public Name As String
    Public Kind As SqlKind
    Public Prec As Byte = 18
    Public Scale As Byte = 0
    Public Max As Boolean       ' nvarchar(max) / varbinary(max)
End Class

' Where the results of a batch go (the TDS session).
Public Interface ISink
    Sub Result(cols As List(Of ColInfo), rows As List(Of Object()))
    Sub Done(count As Long, counted As Boolean, curCmd As UShort)
    Sub BeginTran()
    Sub CommitTran()
    Sub RollbackTran()
    Property NoCount As Boolean
    ReadOnly Property TranCount As Integer
End Interface

Public Class Baza
    Implements ISchemaInfo, IDisposable

    Public ReadOnly Name As String
    Private ReadOnly conn As SqliteConnection
    Private ReadOnly db As sqlite3
    Private Shared ReadOnly CreateLock As New Object
    Public Shared ReadOnly Pl As CultureInfo = CultureInfo.GetCultureInfo("pl-PL")

    Private schemaVersion As Long = -1
    Private ReadOnly tableCols As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly colTypes As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Const CmdSelect As UShort = &HC1, CmdInsert As UShort = &HC3, CmdDelete As UShort = &HC4, CmdUpdate As UShort = &HC5

    ' ---------------------------------------------------------------- opening

    Public Shared Function Open(dataDir As String, name As String, schemaFile As String) As Baza
        If String.IsNullOrWhiteSpace(name) OrElse Not Regex.IsMatch(name, "^[\w\-. ]+$") OrElse name.StartsWith(".") Then
            Throw New TsqlError(4060, "Cannot open database """ & name & """ requested by the login. The login failed.")
        End If
        Dim path = IO.Path.Combine(dataDir, name & ".sqlite")
        SyncLock CreateLock
            ' A database file that does not exist yet is built from schemaFile on first open,
            ' unlike SQL Server, which refuses the login with error 4060 for a database it does
            ' not have; here 4060 comes only from a name that fails the pattern above.
            If Not File.Exists(path) Then Create(path, name, schemaFile)
        End SyncLock
        Return New Baza(path, name)
    End Function

    ' A database not seen before: made from schema.sql (through the same translation as the clients' SQL).
    Private Shared Sub Create(path As String, name As String, schemaFile As String)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Dim tmp = path & ".new"
        For Each f In {tmp, tmp & "-wal", tmp & "-shm", tmp & "-journal"}
            If File.Exists(f) Then File.Delete(f)
        Next
        Dim text = If(schemaFile IsNot Nothing AndAlso File.Exists(schemaFile), File.ReadAllText(schemaFile), "")
        Using b As New Baza(tmp, name)
            If text.Trim().Length > 0 Then
                b.Exec("BEGIN")
                Dim sink As New NullSink
                For Each batch In Regex.Split(text, "^\s*GO\s*;?\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim().Length = 0 Then Continue For
                    Try
                        b.ExecBatch(batch, Nothing, sink)
                    Catch ex As TsqlError
                        Throw New TsqlError(ex.Number, "schema.sql: " & ex.Message & " (statement: " & Left(b.LastSql, 300) & ")")
                    End Try
                Next
                ' A database named NAVDEMO... is the ERP's Navireo edition, with the same schema and sample data.
                If name.StartsWith("NAVDEMO", StringComparison.OrdinalIgnoreCase) Then b.Exec("UPDATE ins_wersja SET wer_Program='Navireo'")
                b.Exec("COMMIT")
            End If
        End Using
        File.Move(tmp, path)
        Console.Error.WriteLine("[sqlserver] created database " & name & " (" & path & ")")
    End Sub

    Private Sub New(path As String, dbName As String)
        Name = dbName
        conn = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = path, .Pooling = False}.ToString())
        conn.Open()
        db = conn.Handle
        raw.sqlite3_busy_timeout(db, 10000)
        Register()
        Exec("PRAGMA journal_mode=WAL")
        Exec("CREATE TEMP VIEW sysobjects AS SELECT name, name AS id, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS xtype, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'TR' END AS type FROM main.sqlite_master WHERE type IN ('table','view','trigger') AND substr(name,1,7) <> 'sqlite_'")
        Exec("CREATE TEMP VIEW syscolumns AS SELECT m.name AS id, p.name AS name, p.cid + 1 AS colid FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        conn.Close()
        conn.Dispose()
    End Sub

    ' ---------------------------------------------------------------- functions and collation

    Private Shared Function IsNull(o As Object) As Boolean
        Return o Is Nothing OrElse TypeOf o Is DBNull
    End Function

    Private Shared Function Txt(o As Object) As String
        If TypeOf o Is Double Then Return CDbl(o).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf o Is Byte() Then Return Encoding.UTF8.GetString(CType(o, Byte()))
        Return Convert.ToString(o, CultureInfo.InvariantCulture)
    End Function

    ' Any stored or given form of a datetime; Nothing when it is none.
    Public Shared Function ToDate(o As Object) As DateTime?
        If IsNull(o) Then Return Nothing
        If TypeOf o Is DateTime Then Return CType(o, DateTime)
        If TypeOf o Is Long OrElse TypeOf o Is Double Then
            Dim s = Txt(o)
            ' An eight-digit number is handed to TSql.ParseDate as text, while SQL Server converts
            ' every integer to datetime as a count of days from 1900-01-01, as the next line does
            ' only for other numbers.
            If Regex.IsMatch(s, "^\d{8}$") Then Return TSql.ParseDate(s)
            Return New DateTime(1900, 1, 1).AddDays(CDbl(o))
        End If
        Dim t = Txt(o)
        If t.Trim() = "" Then Return New DateTime(1900, 1, 1)   ' as SQL Server reads ''
        Dim d = TSql.ParseDate(t)
        If d.HasValue Then Return d
        Dim r As DateTime
        If DateTime.TryParse(t, CultureInfo.InvariantCulture, DateTimeStyles.None, r) Then Return r
        If DateTime.TryParse(t, Pl, DateTimeStyles.None, r) Then Return r
        Return Nothing
    End Function

    Private Shared ReadOnly LikeCache As New Dictionary(Of String, Regex)

    Private Shared Function LikeRegex(pattern As String, esc As String) As Regex
        Dim key = pattern & ChrW(0) & esc
        SyncLock LikeCache
            Dim r As Regex = Nothing
            If LikeCache.TryGetValue(key, r) Then Return r
            Dim sb As New StringBuilder("^")
            Dim i = 0
            While i < pattern.Length
                Dim c = pattern(i)
                If esc IsNot Nothing AndAlso esc.Length > 0 AndAlso c = esc(0) AndAlso i + 1 < pattern.Length Then
                    sb.Append(Regex.Escape(pattern(i + 1).ToString()))
                    i += 1
                ElseIf c = "%"c Then
                    sb.Append(".*")
                ElseIf c = "_"c Then
                    sb.Append(".")
                ElseIf c = "["c AndAlso pattern.IndexOf("]"c, i + 1) > i Then
                    Dim e = pattern.IndexOf("]"c, i + 1)
                    sb.Append("[").Append(pattern.Substring(i + 1, e - i - 1).Replace("\", "\\")).Append("]")
                    i = e
                Else
                    sb.Append(Regex.Escape(c.ToString()))
                End If
                i += 1
            End While
            sb.Append("$")
            r = New Regex(sb.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant)
            LikeCache(key) = r
            Return r
        End SyncLock
    End Function

    Private Function ObjectId(o As Object) As Object
        If IsNull(o) Then Return DBNull.Value
        Dim n = Txt(o)
        Dim parts = n.Split("."c)
        n = parts(parts.Length - 1).Trim().Trim("["c, "]"c, """"c)
        Dim st As sqlite3_stmt = Nothing
        raw.sqlite3_prepare_v2(db, "SELECT name FROM main.sqlite_master WHERE type IN ('table','view','trigger','index') AND lower(name) = lower(?1)", st)
        Try
            raw.sqlite3_bind_text(st, 1, n)
            If raw.sqlite3_step(st) = raw.SQLITE_ROW Then Return raw.sqlite3_column_text(st, 0).utf8_to_string()
            Return DBNull.Value
        Finally
            raw.sqlite3_finalize(st)
        End Try
    End Function

    Private Sub Register()
        conn.CreateCollation("Polish_CI_AS", Function(a As String, b As String) Pl.CompareInfo.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), CompareOptions.IgnoreCase))
        ' getdate yields the local time as text from TSql.DateText, not a datetime value, so a
        ' bare SELECT getdate() column takes its type from a CAST hint or, failing that, is
        ' reported as nvarchar by Columns, where SQL Server reports datetime.
        conn.CreateFunction("getdate", Function() TSql.DateText(DateTime.Now), False)
        conn.CreateFunction("db_name", Function() Name, True)
        conn.CreateFunction("len", Function(o As Object) If(IsNull(o), DBNull.Value, CObj(CLng(Txt(o).TrimEnd(" "c).Length))), True)
        ' upper and lower give back a non-string argument unchanged (upper(12) stays an integer),
        ' whereas SQL Server returns a character value.
        conn.CreateFunction("upper", Function(o As Object) If(TypeOf o Is String, CStr(o).ToUpper(Pl), o), True)
        conn.CreateFunction("lower", Function(o As Object) If(TypeOf o Is String, CStr(o).ToLower(Pl), o), True)
        conn.CreateFunction("year", Function(o As Object) DatePart(o, 0), True)
        conn.CreateFunction("month", Function(o As Object) DatePart(o, 1), True)
        conn.CreateFunction("day", Function(o As Object) DatePart(o, 2), True)
        conn.CreateFunction("tsql_datetime", Function(o As Object) As Object
                                                 If IsNull(o) Then Return DBNull.Value
                                                 Dim d = ToDate(o)
                                                 If Not d.HasValue Then Throw New Exception("Conversion failed when converting date and/or time from character string.")
                                                 Return TSql.DateText(d.Value)
                                             End Function, True)
        conn.CreateFunction("object_id", Function(o As Object) ObjectId(o), False)
        ' The type argument is ignored, so OBJECT_ID('x','U') also finds a view or trigger named
        ' x, where SQL Server gives NULL. Any schema prefix is dropped as well. The result is the
        ' object's name, not an integer id, matching the id column of the sysobjects view made in
        ' New.
        conn.CreateFunction("object_id", Function(o As Object, t As Object) ObjectId(o), False)
        conn.CreateFunction("like", Function(p As Object, v As Object) As Object
                                        If IsNull(p) OrElse IsNull(v) Then Return DBNull.Value
                                        Return If(LikeRegex(Txt(p), Nothing).IsMatch(Txt(v)), 1L, 0L)
                                    End Function, True)
        conn.CreateFunction("like", Function(p As Object, v As Object, e As Object) As Object
                                        If IsNull(p) OrElse IsNull(v) Then Return DBNull.Value
                                        Return If(LikeRegex(Txt(p), If(IsNull(e), Nothing, Txt(e))).IsMatch(Txt(v)), 1L, 0L)
                                    End Function, True)
        ' An empty string to find gives 1 here, because CompareInfo.IndexOf returns 0 for it,
        ' while SQL Server's CHARINDEX gives 0.
        conn.CreateFunction("charindex", Function(a As Object, b As Object) As Object
                                             If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
                                             Return CLng(Pl.CompareInfo.IndexOf(Txt(b), Txt(a), CompareOptions.IgnoreCase) + 1)
                                         End Function, True)
    End Sub

    Private Shared Function DatePart(o As Object, part As Integer) As Object
        Dim d = ToDate(o)
        If Not d.HasValue Then Return DBNull.Value
        Return CLng(If(part = 0, d.Value.Year, If(part = 1, d.Value.Month, d.Value.Day)))
    End Function

    ' ---------------------------------------------------------------- schema knowledge for the translation

    Private Sub RefreshSchema()
        Dim v = CLng(Query("PRAGMA schema_version", Nothing).Rows(0)(0))
        If v = schemaVersion Then Return
        schemaVersion = v
        tableCols.Clear()
        colTypes.Clear()
        Dim q As QueryResult
        Try
            q = Query("SELECT m.name, p.name, p.type FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') ORDER BY m.name, p.cid", Nothing)
        Catch ex As TsqlError
            q = Query("SELECT m.name, p.name, p.type FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' ORDER BY m.name, p.cid", Nothing)
        End Try
        For Each r In q.Rows
            Dim t = Txt(r(0)), c = Txt(r(1))
            If Not colTypes.ContainsKey(c) Then colTypes(c) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            colTypes(c).Add(Txt(r(2)))
            If Not tableCols.ContainsKey(t) Then tableCols(t) = New List(Of String)
            tableCols(t).Add(c)
        Next
    End Sub

    ' True when every column of that name (in any table) is of the kind.
    Private Function OnlyKind(name As String, kind As SqlKind) As Boolean
        Dim s As HashSet(Of String) = Nothing
        Return colTypes.TryGetValue(name, s) AndAlso s.All(Function(decl)
                                                               Dim k = MapDeclType(decl)
                                                               Return k IsNot Nothing AndAlso k.Kind = kind
                                                           End Function)
    End Function

    Public Function IsDateColumn(name As String) As Boolean Implements ISchemaInfo.IsDateColumn
        Return OnlyKind(name, SqlKind.DateTime)
    End Function

    Public Function IsTextColumn(name As String) As Boolean Implements ISchemaInfo.IsTextColumn
        Return OnlyKind(name, SqlKind.NVarChar)
    End Function

    Public Function ColumnType(name As String) As String Implements ISchemaInfo.ColumnType
        Dim s As HashSet(Of String) = Nothing
        If colTypes.TryGetValue(name, s) AndAlso s.Count = 1 Then Return s.First()
        Return Nothing
    End Function

    Public Function TableColumns(table As String) As List(Of String) Implements ISchemaInfo.TableColumns
        Dim r As List(Of String) = Nothing
        tableCols.TryGetValue(table, r)
        Return r
    End Function

    ' ---------------------------------------------------------------- running SQL

    Public Class QueryResult
        Public Names As New List(Of String)
        Public DeclTypes As New List(Of String)
        Public Rows As New List(Of Object())
        Public Changes As Long
    End Class

    Public LastSql As String = ""

    Private Sub Exec(sql As String)
        Query(sql, Nothing)
    End Sub

    Private Function SqliteError(msg As String) As TsqlError
        Dim m = Regex.Match(msg, "^no such table: (?:main\.)?(.+)$")
        If m.Success Then Return New TsqlError(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "^no such column: (.+)$")
        If m.Success Then Return New TsqlError(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "^near ""(.*)"": syntax error$")
        If m.Success Then Return New TsqlError(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.")
        ' Every SQLite UNIQUE failure is reported as 2627, the number SQL Server uses for a
        ' PRIMARY KEY or UNIQUE constraint; SQL Server reports a duplicate in a plain unique index
        ' as 2601 instead.
        If msg.StartsWith("UNIQUE constraint failed") Then Return New TsqlError(2627, "Violation of PRIMARY KEY or UNIQUE constraint. Cannot insert duplicate key (" & msg & ").")
        If msg.StartsWith("NOT NULL constraint failed") Then Return New TsqlError(515, "Cannot insert the value NULL into column (" & msg & ").")
        m = Regex.Match(msg, "^table (\S+) already exists$")
        If m.Success Then Return New TsqlError(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
        Return New TsqlError(50000, msg)
    End Function

    Private Function Query(sql As String, params As Dictionary(Of String, Object)) As QueryResult
        LastSql = sql
        Dim st As sqlite3_stmt = Nothing
        If raw.sqlite3_prepare_v2(db, sql, st) <> raw.SQLITE_OK Then Throw SqliteError(raw.sqlite3_errmsg(db).utf8_to_string())
        Try
            Dim q As New QueryResult
            For i = 1 To raw.sqlite3_bind_parameter_count(st)
                Dim pn = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string()
                Dim v As Object = Nothing
                If pn Is Nothing OrElse params Is Nothing OrElse Not params.TryGetValue(pn, v) Then Throw New TsqlError(137, "Must declare the scalar variable """ & pn & """.")
                Bind(st, i, v)
            Next
            Dim n = raw.sqlite3_column_count(st)
            For i = 0 To n - 1
                q.Names.Add(raw.sqlite3_column_name(st, i).utf8_to_string())
                q.DeclTypes.Add(raw.sqlite3_column_decltype(st, i).utf8_to_string())
            Next
            While True
                Dim rc = raw.sqlite3_step(st)
                If rc = raw.SQLITE_DONE Then Exit While
                If rc <> raw.SQLITE_ROW Then Throw SqliteError(raw.sqlite3_errmsg(db).utf8_to_string())
                Dim row(n - 1) As Object
                For i = 0 To n - 1
                    Select Case raw.sqlite3_column_type(st, i)
                        Case raw.SQLITE_INTEGER : row(i) = raw.sqlite3_column_int64(st, i)
                        Case raw.SQLITE_FLOAT : row(i) = raw.sqlite3_column_double(st, i)
                        Case raw.SQLITE_TEXT : row(i) = raw.sqlite3_column_text(st, i).utf8_to_string()
                        Case raw.SQLITE_BLOB : row(i) = raw.sqlite3_column_blob(st, i).ToArray()
                        Case Else : row(i) = DBNull.Value
                    End Select
                Next
                q.Rows.Add(row)
            End While
            q.Changes = raw.sqlite3_changes(db)
            Return q
        Finally
            raw.sqlite3_finalize(st)
        End Try
    End Function

    Private Shared Sub Bind(st As sqlite3_stmt, i As Integer, v As Object)
        If IsNull(v) Then
            raw.sqlite3_bind_null(st, i)
        ElseIf TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
            raw.sqlite3_bind_int64(st, i, Convert.ToInt64(v))
        ElseIf TypeOf v Is Boolean Then
            raw.sqlite3_bind_int64(st, i, If(CBool(v), 1L, 0L))
        ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
            ' Decimal values, money included, are bound as Double, so they are stored and compared
            ' as binary floating point rather than as SQL Server's exact decimals.
            raw.sqlite3_bind_double(st, i, Convert.ToDouble(v))
        ElseIf TypeOf v Is DateTime Then
            raw.sqlite3_bind_text(st, i, TSql.DateText(CType(v, DateTime)))
        ElseIf TypeOf v Is Byte() Then
            raw.sqlite3_bind_blob(st, i, CType(v, Byte()))
        Else
            raw.sqlite3_bind_text(st, i, Txt(v))
        End If
    End Sub

    ' ---------------------------------------------------------------- batches

    Public Sub ExecBatch(sql As String, params As Dictionary(Of String, Object), sink As ISink)
        RefreshSchema()
        For Each s In TSql.Parse(sql)
            Run(s, params, sink)
        Next
    End Sub

    Private Sub Run(s As Stmt, params As Dictionary(Of String, Object), sink As ISink)
        Select Case s.Kind
            Case Stmt.Block
                For Each x In s.Items
                    Run(x, params, sink)
                Next
            Case Stmt.IfStmt
                Dim tr = TSql.Translate(s.Toks, Me, sink.TranCount)
                Dim q = Query("SELECT CASE WHEN (" & tr.Sql & ") THEN 1 ELSE 0 END", params)
                If CLng(q.Rows(0)(0)) = 1 Then
                    Run(s.Body, params, sink)
                ElseIf s.ElseBody IsNot Nothing Then
                    Run(s.ElseBody, params, sink)
                End If
            Case Else
                RunSimple(s.Toks, params, sink)
        End Select
    End Sub

    Private Sub RunSimple(t As List(Of Tok), params As Dictionary(Of String, Object), sink As ISink)
        Dim first = t(0)
        If first.IsWord("SET") Then
            ' SET NOCOUNT ON/OFF; other SET options (ANSI_NULLS, DATEFORMAT, XACT_ABORT ...) change nothing here.
            If t.Count > 2 AndAlso t(1).IsWord("NOCOUNT") Then sink.NoCount = t(2).IsWord("ON")
            ' A SET @variable raises error 50000 where SQL Server assigns the variable; DECLARE,
            ' EXEC, WHILE and RETURN are refused the same way below.
            If t.Count > 1 AndAlso t(1).Text.StartsWith("@") Then Throw New TsqlError(50000, "Variables are not supported by the SQL Server stand-in.")
            Return
        End If
        If first.IsWord("BEGIN") Then
            sink.BeginTran()
            sink.Done(0, False, 0)
            Return
        End If
        If first.IsWord("COMMIT") Then
            sink.CommitTran()
            sink.Done(0, False, 0)
            Return
        End If
        If first.IsWord("ROLLBACK") Then
            sink.RollbackTran()
            sink.Done(0, False, 0)
            Return
        End If
        ' These statements are dropped without effect or reply. PRINT sends no message and USE
        ' does not switch the database, as they would in SQL Server.
        If first.IsWord("PRINT", "GO", "USE", "SAVE", "GRANT", "DENY", "REVOKE") Then Return
        If first.IsWord("DECLARE", "EXEC", "EXECUTE", "WHILE", "RETURN") Then Throw New TsqlError(50000, first.Up & " is not supported by the SQL Server stand-in.")

        Dim tr = TSql.Translate(t, Me, sink.TranCount)
        If tr.Sql Is Nothing Then
            sink.Done(0, False, 0)
            Return
        End If
        Dim q = Query(tr.Sql, params)
        If q.Names.Count > 0 Then
            sink.Result(Columns(q, tr.Hints), q.Rows)
            sink.Done(q.Rows.Count, True, CmdSelect)
        ElseIf first.IsWord("INSERT") Then
            sink.Done(q.Changes, True, CmdInsert)
        ElseIf first.IsWord("UPDATE") Then
            sink.Done(q.Changes, True, CmdUpdate)
        ElseIf first.IsWord("DELETE") Then
            sink.Done(q.Changes, True, CmdDelete)
        Else
            sink.Done(0, False, 0)
            If first.IsWord("CREATE", "DROP", "ALTER") Then RefreshSchema()
        End If
    End Sub

    ' ---------------------------------------------------------------- result column types

    ' SQL Server type of a declared column type (SQLite keeps the declared text), or Nothing.
    Public Shared Function MapDeclType(decl As String) As ColInfo
        If String.IsNullOrEmpty(decl) Then Return Nothing
        Dim u = decl.ToUpperInvariant().Replace("[", "").Replace("]", "")
        Dim c As New ColInfo
        If u.Contains("TIMESTAMP") OrElse u.Contains("ROWVERSION") OrElse u.Contains("BINARY") OrElse u.Contains("IMAGE") OrElse u.Contains("BLOB") Then
            c.Kind = SqlKind.VarBinary
        ElseIf u.Contains("DATE") OrElse u.Contains("TIME") Then
            c.Kind = SqlKind.DateTime
        ElseIf u.Contains("CHAR") OrElse u.Contains("TEXT") OrElse u.Contains("CLOB") OrElse u.Contains("XML") OrElse u.Contains("UNIQUEIDENTIFIER") OrElse u.Contains("SYSNAME") Then
            c.Kind = SqlKind.NVarChar
        ElseIf u.Contains("BIGINT") Then
            c.Kind = SqlKind.Int8
        ElseIf u.Contains("SMALLINT") Then
            c.Kind = SqlKind.Int2
        ElseIf u.Contains("TINYINT") Then
            c.Kind = SqlKind.Int1
        ElseIf u.Contains("INT") Then
            c.Kind = SqlKind.Int4
        ElseIf u.Contains("BIT") OrElse u.Contains("BOOL") Then
            c.Kind = SqlKind.Bit
        ElseIf u.Contains("MONEY") Then
            c.Kind = SqlKind.Money
        ElseIf u.Contains("DEC") OrElse u.Contains("NUMERIC") Then
            c.Kind = SqlKind.Dec
            Dim m = Regex.Match(u, "\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\)")
            If m.Success Then
                c.Prec = CByte(Math.Min(38, Math.Max(1, CInt(m.Groups(1).Value))))
                If m.Groups(2).Success Then c.Scale = CByte(Math.Min(c.Prec, CInt(m.Groups(2).Value)))
            End If
        ElseIf u.Contains("REAL") AndAlso Not u.Contains("FLOAT") Then
            c.Kind = SqlKind.Real
        ElseIf u.Contains("FLOA") OrElse u.Contains("DOUB") OrElse u.Contains("REAL") Then
            c.Kind = SqlKind.Float
        Else
            Return Nothing
        End If
        Return c
    End Function

    ' Column types: declared type, else the CAST seen in the query, else the values.
    Private Shared Function Columns(q As QueryResult, hints As Dictionary(Of String, String)) As List(Of ColInfo)
        Dim r As New List(Of ColInfo)
        For i = 0 To q.Names.Count - 1
            Dim nm = q.Names(i)
            Dim c = MapDeclType(q.DeclTypes(i))
            Dim h As String = Nothing
            If c Is Nothing AndAlso nm IsNot Nothing AndAlso hints.TryGetValue(nm, h) Then c = MapDeclType(h)
            Dim hasInt = False, hasReal = False, hasText = False, hasBlob = False, big = False
            Dim maxLen = 0
            For Each row In q.Rows
                Dim v = row(i)
                If TypeOf v Is Long Then
                    hasInt = True
                    If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then big = True
                ElseIf TypeOf v Is Double Then
                    hasReal = True
                ElseIf TypeOf v Is String Then
                    hasText = True
                    maxLen = Math.Max(maxLen, CStr(v).Length)
                ElseIf TypeOf v Is Byte() Then
                    hasBlob = True
                    maxLen = Math.Max(maxLen, CType(v, Byte()).Length)
                End If
            Next
            If c Is Nothing Then
                c = New ColInfo
                If hasText Then
                    c.Kind = SqlKind.NVarChar
                ElseIf hasBlob Then
                    c.Kind = SqlKind.VarBinary
                ElseIf hasReal Then
                    c.Kind = SqlKind.Float
                ElseIf hasInt Then
                    c.Kind = If(big, SqlKind.Int8, SqlKind.Int4)
                Else
                    c.Kind = SqlKind.NVarChar
                End If
            End If
            If big AndAlso (c.Kind = SqlKind.Int4 OrElse c.Kind = SqlKind.Int2 OrElse c.Kind = SqlKind.Int1) Then c.Kind = SqlKind.Int8
            If c.Kind = SqlKind.NVarChar AndAlso (maxLen > 4000 OrElse hasBlob) Then c.Max = True
            If c.Kind = SqlKind.VarBinary AndAlso (maxLen > 8000 OrElse hasText) Then c.Max = True
            ' SQL Server gives an unnamed expression no column name.
            If c IsNot Nothing Then c.Name = If(nm Is Nothing OrElse Regex.IsMatch(nm, "^[0-9'(\-]|[()*+/|,=<>]"), "", nm)
            r.Add(c)
        Next
        Return r
    End Function

    ' A sink that drops everything (schema.sql).
    Private Class NullSink
        Implements ISink
        Public Sub Result(cols As List(Of ColInfo), rows As List(Of Object())) Implements ISink.Result
        End Sub
        Public Sub Done(count As Long, counted As Boolean, curCmd As UShort) Implements ISink.Done
        End Sub
        Public Sub BeginTran() Implements ISink.BeginTran
        End Sub
        Public Sub CommitTran() Implements ISink.CommitTran
        End Sub
        Public Sub RollbackTran() Implements ISink.RollbackTran
        End Sub
        Public Property NoCount As Boolean Implements ISink.NoCount
        Public ReadOnly Property TranCount As Integer Implements ISink.TranCount
            Get
                Return 0
            End Get
        End Property
    End Class

    ' Transaction statements of the session.
    Public Sub Begin()
        ' BEGIN IMMEDIATE takes SQLite's write lock on the whole database file at once. Another
        ' session that wants to write waits up to the 10-second busy timeout set in New and then
        ' fails. SQL Server instead locks rows and pages.
        Exec("BEGIN IMMEDIATE")
    End Sub

    Public Sub Commit()
        If raw.sqlite3_get_autocommit(db) = 0 Then Exec("COMMIT")
    End Sub

    Public Sub Rollback()
        If raw.sqlite3_get_autocommit(db) = 0 Then Exec("ROLLBACK")
    End Sub
End Class
