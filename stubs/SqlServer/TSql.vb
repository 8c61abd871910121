' Stands in for SQL Server: reads the T-SQL text the program sends (tokens, statements,
' IF/ELSE, BEGIN...END) and writes each statement out as SQLite SQL. Only the T-SQL forms
' the program's code sends are translated; everything else goes to SQLite as written.

Imports System.Text.RegularExpressions

Public Enum TokKind
    Word        ' keyword, identifier, @param, @@variable
    Quoted      ' [name] or "name"
    Str         ' 'text' (an N'text' prefix is dropped)
    Num
    Sym
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Hint As String       ' T-SQL type of a CAST/CONVERT, for the result column type

    Public Sub New(k As TokKind, t As String)
        Kind = k
        Text = t
    End Sub

    Public ReadOnly Property Up As String
        Get
            Return Text.ToUpperInvariant()
        End Get
    End Property

    Public Function IsWord(ParamArray w() As String) As Boolean
        If Kind <> TokKind.Word Then Return False
        For Each x In w
            If String.Equals(Text, x, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsSym(s As String) As Boolean
        Return Kind = TokKind.Sym AndAlso Text = s
    End Function

    ' Identifier text without [ ] or " ".
    Public ReadOnly Property Name As String
        Get
            If Kind = TokKind.Quoted Then Return Text.Substring(1, Text.Length - 2).Replace("]]", "]").Replace("""""", """")
            Return Text
        End Get
    End Property

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokKind.Quoted OrElse Kind = TokKind.Word
        End Get
    End Property

    ' Value of a string literal.
    Public ReadOnly Property StrValue As String
        Get
            Return Text.Substring(1, Text.Length - 2).Replace("''", "'")
        End Get
    End Property

    Public Shared Function FromString(s As String) As Tok
        Return New Tok(TokKind.Str, "'" & s.Replace("'", "''") & "'")
    End Function

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

' A parsed statement: a simple one, IF cond body [ELSE body], or a BEGIN...END block.
Public Class Stmt
    Public Const Simple As Integer = 0, IfStmt As Integer = 1, Block As Integer = 2
    Public Kind As Integer
    Public Toks As New List(Of Tok)
    Public Body As Stmt
    Public ElseBody As Stmt
    Public Items As New List(Of Stmt)
End Class

Public Class TsqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(nr As Integer, msg As String)
        MyBase.New(msg)
        Number = nr
    End Sub
End Class

' What the translation needs to know about the database's tables.
Public Interface ISchemaInfo
    Function IsDateColumn(name As String) As Boolean
    Function IsTextColumn(name As String) As Boolean
    Function TableColumns(table As String) As List(Of String)
    Function ColumnType(name As String) As String
End Interface

Public Module TSql

    Private ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "IF", "BEGIN", "SET", "DECLARE",
        "EXEC", "EXECUTE", "PRINT", "RETURN", "TRUNCATE", "COMMIT", "ROLLBACK", "SAVE", "USE", "WHILE", "GO",
        "GRANT", "DENY", "REVOKE"}

    Private ReadOnly TextTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml", "uniqueidentifier"}

    Private ReadOnly DateTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "datetime", "smalldatetime", "date", "datetime2", "time", "datetimeoffset"}

    Private ReadOnly TableHints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "READUNCOMMITTED", "READCOMMITTED", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "NOWAIT",
        "READPAST", "TABLOCK", "TABLOCKX", "PAGLOCK", "XLOCK", "SERIALIZABLE", "REPEATABLEREAD"}

    Private ReadOnly StringFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "LTRIM", "RTRIM", "UPPER", "LOWER", "REPLACE", "SUBSTRING", "LEFT", "RIGHT"}

    ' ---------------------------------------------------------------- tokens

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf(0)
                    i += 1
                End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim s = i
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then
                            i += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    i += 1
                End While
                If i >= n Then Throw New TsqlError(105, "Unclosed quotation mark after the character string '" & sql.Substring(s + 1) & "'.")
                i += 1
                r.Add(New Tok(TokKind.Str, sql.Substring(s, i - s)))
            ElseIf c = "["c OrElse c = """"c Then
                Dim z = If(c = "["c, "]"c, """"c)
                Dim s = i
                i += 1
                While i < n
                    If sql(i) = z Then
                        If i + 1 < n AndAlso sql(i + 1) = z Then
                            i += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    i += 1
                End While
                ' An unclosed [ or " identifier takes the rest of the batch here without an error.
                ' SQL Server rejects such a batch as an unclosed quotation mark.
                i = Math.Min(i + 1, n)
                r.Add(New Tok(TokKind.Quoted, sql.Substring(s, i - s)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s = i
                If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(sql(i))
                        i += 1
                    End While
                Else
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                        i += 1
                    End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "+"c OrElse sql(i + 1) = "-"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i))
                            i += 1
                        End While
                    End If
                End If
                r.Add(New Tok(TokKind.Num, sql.Substring(s, i - s)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                    i += 1
                End While
                r.Add(New Tok(TokKind.Word, sql.Substring(s, i - s)))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||" OrElse two = "!<" OrElse two = "!>" Then
                    r.Add(New Tok(TokKind.Sym, two))
                    i += 2
                Else
                    r.Add(New Tok(TokKind.Sym, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return r
    End Function

    ' ---------------------------------------------------------------- statements

    ' Splits a batch into statements. T-SQL needs no ';' between statements, so a statement
    ' also ends where a statement keyword starts at the outer level.
    Public Function Parse(sql As String) As List(Of Stmt)
        Dim t = Tokenize(sql)
        Dim p = 0
        Dim r As New List(Of Stmt)
        While p < t.Count
            If t(p).IsSym(";") Then
                p += 1
            Else
                r.Add(ParseStatement(t, p))
            End If
        End While
        Return r
    End Function

    Private Function ParseStatement(t As List(Of Tok), ByRef p As Integer) As Stmt
        Dim k = t(p)
        If k.IsWord("IF") Then
            Dim s As New Stmt With {.Kind = Stmt.IfStmt}
            p += 1
            Dim depth = 0
            While p < t.Count
                If t(p).IsSym("(") Then depth += 1
                If t(p).IsSym(")") Then depth -= 1
                If depth = 0 AndAlso t(p).Kind = TokKind.Word AndAlso Starters.Contains(t(p).Text) AndAlso s.Toks.Count > 0 Then Exit While
                s.Toks.Add(t(p))
                p += 1
            End While
            If p >= t.Count Then Throw New TsqlError(102, "Incorrect syntax near the end of the IF statement.")
            s.Body = ParseStatement(t, p)
            While p < t.Count AndAlso t(p).IsSym(";")
                p += 1
            End While
            If p < t.Count AndAlso t(p).IsWord("ELSE") Then
                p += 1
                s.ElseBody = ParseStatement(t, p)
            End If
            Return s
        End If
        If k.IsWord("BEGIN") AndAlso Not (p + 1 < t.Count AndAlso t(p + 1).IsWord("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
            Dim s As New Stmt With {.Kind = Stmt.Block}
            p += 1
            While True
                If p >= t.Count Then Throw New TsqlError(102, "Incorrect syntax: BEGIN without END.")
                If t(p).IsWord("END") Then
                    p += 1
                    Exit While
                End If
                If t(p).IsSym(";") Then
                    p += 1
                Else
                    s.Items.Add(ParseStatement(t, p))
                End If
            End While
            Return s
        End If
        If k.IsWord("END", "ELSE") Then Throw New TsqlError(156, "Incorrect syntax near the keyword '" & k.Text & "'.")
        Return ParseSimple(t, p)
    End Function

    Private Function ParseSimple(t As List(Of Tok), ByRef p As Integer) As Stmt
        Dim s As New Stmt With {.Kind = Stmt.Simple}
        Dim first = t(p).Up
        Dim depth = 0, caseDepth = 0
        Dim insertSource = False, updateSet = False
        While p < t.Count
            Dim k = t(p)
            If s.Toks.Count > 0 AndAlso depth = 0 Then
                If k.IsSym(";") Then
                    p += 1
                    Exit While
                End If
                If k.Kind = TokKind.Word Then
                    If caseDepth = 0 AndAlso k.IsWord("END", "ELSE") Then Exit While
                    If Starters.Contains(k.Text) Then
                        Dim prev = s.Toks(s.Toks.Count - 1)
                        Dim goOn = False
                        Select Case k.Up
                            Case "SELECT"
                                If prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") Then
                                    goOn = True
                                ElseIf first = "INSERT" AndAlso Not insertSource Then
                                    goOn = True
                                    insertSource = True
                                ElseIf first = "CREATE" AndAlso prev.IsWord("AS") Then
                                    goOn = True
                                End If
                            Case "SET"
                                If first = "UPDATE" AndAlso Not updateSet Then
                                    goOn = True
                                    updateSet = True
                                ElseIf prev.IsWord("DELETE", "UPDATE") Then
                                    goOn = True
                                End If
                            Case "DELETE", "UPDATE"
                                goOn = prev.IsWord("ON")
                        End Select
                        If Not goOn Then Exit While
                    End If
                    If k.IsWord("VALUES") AndAlso first = "INSERT" Then insertSource = True
                End If
            End If
            If k.IsSym("(") Then depth += 1
            If k.IsSym(")") Then depth -= 1
            If k.IsWord("CASE") Then caseDepth += 1
            If k.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            s.Toks.Add(k)
            p += 1
        End While
        Return s
    End Function

    ' ---------------------------------------------------------------- dates

    Private ReadOnly ReDashed As New Regex("^(\d{4})-(\d{1,2})-(\d{1,2})(?:[ T](\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?)?$", RegexOptions.Compiled)
    Private ReadOnly ReCompact As New Regex("^(\d{4})(\d{2})(\d{2})(?:[ T](\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?)?$", RegexOptions.Compiled)

    ' The stored form of a datetime: yyyy-MM-dd HH:mm:ss.fff
    Public Function DateText(d As DateTime) As String
        ' Milliseconds are kept as given and longer fractions are cut off. SQL Server's datetime
        ' instead rounds to steps of .000, .003 or .007 seconds, so stored values can differ in
        ' the last digit.
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    ' Reads 'yyyyMMdd', 'yyyy-MM-dd', each with optional ' HH:mm[:ss[.fff]]'; Nothing if not a date.
    Public Function ParseDate(s As String, Optional compact As Boolean = True) As DateTime?
        If s Is Nothing Then Return Nothing
        s = s.Trim()
        Dim m = ReDashed.Match(s)
        If Not m.Success AndAlso compact Then m = ReCompact.Match(s)
        If Not m.Success Then Return Nothing
        Try
            Dim d As New DateTime(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value))
            If m.Groups(4).Success Then
                ' Hours, minutes and seconds are added to the date rather than checked, so an hour
                ' such as 25 rolls over into the next day here. SQL Server refuses to convert a
                ' time that is out of range.
                d = d.AddHours(CInt(m.Groups(4).Value)).AddMinutes(CInt(m.Groups(5).Value))
                If m.Groups(6).Success Then d = d.AddSeconds(CInt(m.Groups(6).Value))
                If m.Groups(7).Success Then d = d.AddTicks(CLng(m.Groups(7).Value.PadRight(7, "0"c)))
            End If
            Return d
        Catch ex As ArgumentOutOfRangeException
            Return Nothing
        End Try
    End Function

    ' ---------------------------------------------------------------- translation

    ' Result of translating one statement.
    Public Class Translated
        Public Sql As String
        Public Hints As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)   ' result column -> T-SQL type from CAST
    End Class

    Private Function Matching(t As List(Of Tok), open As Integer) As Integer
        Dim d = 0
        For i = open To t.Count - 1
            If t(i).IsSym("(") Then d += 1
            If t(i).IsSym(")") Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    Private Function Sig(t As List(Of Tok), i As Integer) As Tok
        If i < 0 OrElse i >= t.Count Then Return Nothing
        Return t(i)
    End Function

    Public Function Translate(tin As List(Of Tok), sch As ISchemaInfo, tranCount As Integer) As Translated
        Dim res As New Translated
        Dim t As New List(Of Tok)

        ' Pass 1: prefixes, hints, ISNULL, @@ variables, TOP, N'' and date literals.
        Dim limits As New List(Of KeyValuePair(Of Integer, List(Of Tok)))   ' paren depth -> LIMIT tokens
        Dim depth = 0
        Dim i = 0
        While i < tin.Count
            Dim k = tin(i)
            Dim nx = Sig(tin, i + 1)
            ' [db].[dbo].name, dbo.name, db..name
            If k.IsName AndAlso nx IsNot Nothing AndAlso nx.IsSym(".") Then
                If String.Equals(k.Name, "dbo", StringComparison.OrdinalIgnoreCase) Then
                    i += 2
                    Continue While
                End If
                Dim n2 = Sig(tin, i + 2), n3 = Sig(tin, i + 3)
                If n2 IsNot Nothing AndAlso (n2.IsSym(".") OrElse (n2.IsName AndAlso String.Equals(n2.Name, "dbo", StringComparison.OrdinalIgnoreCase) AndAlso n3 IsNot Nothing AndAlso n3.IsSym("."))) Then
                    i += If(n2.IsSym("."), 3, 4)
                    Continue While
                End If
            End If
            ' WITH (NOLOCK) and (NOLOCK)
            If k.IsWord("WITH") AndAlso nx IsNot Nothing AndAlso nx.IsSym("(") AndAlso Sig(tin, i + 2) IsNot Nothing AndAlso TableHints.Contains(Sig(tin, i + 2).Text) Then
                i = Matching(tin, i + 1) + 1
                Continue While
            End If
            If k.IsSym("(") AndAlso nx IsNot Nothing AndAlso TableHints.Contains(nx.Text) AndAlso Sig(tin, i + 2) IsNot Nothing AndAlso Sig(tin, i + 2).IsSym(")") Then
                i += 3
                Continue While
            End If
            ' ON [PRIMARY], TEXTIMAGE_ON [PRIMARY]
            If k.IsWord("ON", "TEXTIMAGE_ON") AndAlso nx IsNot Nothing AndAlso nx.IsName AndAlso String.Equals(nx.Name, "PRIMARY", StringComparison.OrdinalIgnoreCase) AndAlso (nx.Kind = TokKind.Quoted OrElse k.IsWord("TEXTIMAGE_ON") OrElse Sig(tin, i + 2) Is Nothing OrElse Not Sig(tin, i + 2).IsWord("KEY")) Then
                i += 2
                Continue While
            End If
            ' COLLATE <any SQL Server collation>: case-insensitive ones -> Polish_CI_AS, others -> BINARY
            If k.IsWord("COLLATE") AndAlso nx IsNot Nothing AndAlso nx.IsName Then
                Dim cn = nx.Name.ToUpperInvariant()
                t.Add(k)
                ' Every collation without _BIN or _CS in its name becomes Polish_CI_AS, and every
                ' one with them becomes SQLite's byte-wise BINARY. Accent, width and language
                ' rules of other SQL Server collations are not kept, so a case-sensitive
                ' linguistic collation compares byte by byte here.
                t.Add(New Tok(TokKind.Word, If(cn.Contains("_BIN") OrElse cn.Contains("_CS") OrElse cn = "BINARY", "BINARY", "Polish_CI_AS")))
                i += 2
                Continue While
            End If
            If k.IsWord("ISNULL") AndAlso nx IsNot Nothing AndAlso nx.IsSym("(") Then
                t.Add(New Tok(TokKind.Word, "IFNULL"))
                i += 1
                Continue While
            End If
            ' last_insert_rowid() gives the rowid of the connection's latest insert into any rowid
            ' table, and 0 if there was none. SQL Server's SCOPE_IDENTITY() and @@IDENTITY are
            ' NULL when no identity value was inserted.
            If k.IsWord("SCOPE_IDENTITY") OrElse k.IsWord("@@IDENTITY") Then
                t.Add(New Tok(TokKind.Word, "last_insert_rowid"))
                If k.IsWord("@@IDENTITY") Then
                    t.Add(New Tok(TokKind.Sym, "("))
                    t.Add(New Tok(TokKind.Sym, ")"))
                End If
                i += 1
                Continue While
            End If
            ' changes() counts only rows changed by the last INSERT, UPDATE or DELETE, so after a
            ' SELECT it still reports that earlier change. In SQL Server, @@ROWCOUNT after a
            ' SELECT is the number of rows returned.
            If k.IsWord("@@ROWCOUNT") Then
                t.AddRange({New Tok(TokKind.Word, "changes"), New Tok(TokKind.Sym, "("), New Tok(TokKind.Sym, ")")})
                i += 1
                Continue While
            End If
            If k.IsWord("@@TRANCOUNT") Then
                t.Add(New Tok(TokKind.Num, tranCount.ToString(CultureInfo.InvariantCulture)))
                i += 1
                Continue While
            End If
            If k.IsWord("@@VERSION") Then
                ' @@VERSION is this fixed text rather than SQL Server's version string, so it
                ' carries no SQL Server version number or edition.
                t.Add(Tok.FromString("SQL Server stand-in (SQLite)"))
                i += 1
                Continue While
            End If
            If k.IsWord("CURRENT_TIMESTAMP") Then
                t.AddRange({New Tok(TokKind.Word, "getdate"), New Tok(TokKind.Sym, "("), New Tok(TokKind.Sym, ")")})
                i += 1
                Continue While
            End If
            ' SELECT [DISTINCT] TOP n / TOP (n) -> LIMIT n at the end of that SELECT
            If k.IsWord("TOP") AndAlso t.Count > 0 AndAlso (t(t.Count - 1).IsWord("SELECT", "DISTINCT", "ALL")) Then
                Dim lim As New List(Of Tok)
                If nx IsNot Nothing AndAlso nx.IsSym("(") Then
                    Dim e = Matching(tin, i + 1)
                    lim.AddRange(tin.GetRange(i + 2, e - i - 2))
                    i = e + 1
                Else
                    lim.Add(nx)
                    i += 2
                End If
                If Sig(tin, i) IsNot Nothing AndAlso Sig(tin, i).IsWord("PERCENT") Then Throw New TsqlError(50000, "TOP ... PERCENT is not supported by the SQL Server stand-in.")
                ' WITH TIES is dropped and only LIMIT n remains, so rows tied with the last one
                ' are cut. SQL Server returns every row tied on the ORDER BY values.
                If Sig(tin, i) IsNot Nothing AndAlso Sig(tin, i).IsWord("WITH") AndAlso Sig(tin, i + 1) IsNot Nothing AndAlso Sig(tin, i + 1).IsWord("TIES") Then i += 2
                limits.Add(New KeyValuePair(Of Integer, List(Of Tok))(depth, lim))
                Continue While
            End If
            If k.Kind = TokKind.Str Then
                ' Dates written with dashes are taken as dates anywhere; 'yyyyMMdd' only next to a datetime column (below).
                Dim d = ParseDate(k.StrValue, False)
                If Not d.HasValue Then
                    Dim m = ReCompact.Match(k.StrValue)
                    If m.Success AndAlso m.Groups(4).Success Then d = ParseDate(k.StrValue)
                End If
                If d.HasValue Then k = Tok.FromString(DateText(d.Value))
                ' 'text' AS alias in a select list: compared and sorted like a text column (UNION lists)
                If nx IsNot Nothing AndAlso nx.IsWord("AS") AndAlso t.Count > 0 AndAlso (t(t.Count - 1).IsSym(",") OrElse t(t.Count - 1).IsWord("SELECT", "DISTINCT", "ALL")) Then
                    t.Add(k)
                    t.Add(New Tok(TokKind.Word, "COLLATE"))
                    t.Add(New Tok(TokKind.Word, "Polish_CI_AS"))
                    i += 1
                    Continue While
                End If
            End If
            If k.IsSym("(") Then depth += 1
            If k.IsSym(")") Then
                For j = limits.Count - 1 To 0 Step -1
                    If limits(j).Key = depth Then
                        t.Add(New Tok(TokKind.Word, "LIMIT"))
                        t.AddRange(limits(j).Value)
                        limits.RemoveAt(j)
                    End If
                Next
                depth -= 1
            End If
            t.Add(k)
            i += 1
        End While
        For j = limits.Count - 1 To 0 Step -1
            t.Add(New Tok(TokKind.Word, "LIMIT"))
            t.AddRange(limits(j).Value)
        Next

        ' Pass 2: CAST(x AS type) and CONVERT(type, x[, style]).
        i = 0
        While i < t.Count
            If t(i).IsWord("CONVERT") AndAlso Sig(t, i + 1) IsNot Nothing AndAlso t(i + 1).IsSym("(") Then
                ' CONVERT(type, expr[, style]) -> CAST(expr AS type)
                Dim e = Matching(t, i + 1)
                Dim comma = -1, comma2 = -1, d2 = 0
                For j = i + 2 To e - 1
                    If t(j).IsSym("(") Then d2 += 1
                    If t(j).IsSym(")") Then d2 -= 1
                    If d2 = 0 AndAlso t(j).IsSym(",") Then
                        If comma < 0 Then
                            comma = j
                        ElseIf comma2 < 0 Then
                            comma2 = j
                        End If
                    End If
                Next
                If comma > 0 Then
                    Dim typ = t.GetRange(i + 2, comma - i - 2)
                    Dim expr = t.GetRange(comma + 1, If(comma2 > 0, comma2, e) - comma - 1)
                    Dim nw As New List(Of Tok) From {New Tok(TokKind.Word, "CAST"), New Tok(TokKind.Sym, "(")}
                    nw.AddRange(expr)
                    nw.Add(New Tok(TokKind.Word, "AS"))
                    nw.AddRange(typ)
                    nw.Add(New Tok(TokKind.Sym, ")"))
                    t.RemoveRange(i, e - i + 1)
                    t.InsertRange(i, nw)
                End If
            End If
            If t(i).IsWord("CAST") AndAlso Sig(t, i + 1) IsNot Nothing AndAlso t(i + 1).IsSym("(") Then
                Dim e = Matching(t, i + 1)
                Dim asAt = -1, d2 = 0
                For j = i + 2 To e - 1
                    If t(j).IsSym("(") Then d2 += 1
                    If t(j).IsSym(")") Then d2 -= 1
                    If d2 = 0 AndAlso t(j).IsWord("AS") Then asAt = j
                Next
                If asAt > 0 AndAlso asAt + 1 < e Then
                    Dim typName = t(asAt + 1).Name
                    Dim typFull = String.Join("", t.GetRange(asAt + 1, e - asAt - 1).Select(Function(x) x.Name))
                    t(i).Hint = typFull
                    Dim sqliteType As String = Nothing
                    If DateTypes.Contains(typName) Then
                        ' CAST(x AS datetime) -> tsql_datetime(x)
                        t.RemoveRange(asAt, e - asAt)
                        t(i) = New Tok(TokKind.Word, "tsql_datetime") With {.Hint = typFull}
                        Continue While
                    ElseIf TextTypes.Contains(typName) Then
                        ' The length of a text type is dropped with the rest of the type. So
                        ' CAST(x AS varchar(3)) keeps the whole string here, while SQL Server cuts
                        ' it to three characters.
                        sqliteType = "TEXT"
                    ElseIf typName.ToLowerInvariant().Contains("int") OrElse String.Equals(typName, "bit", StringComparison.OrdinalIgnoreCase) Then
                        ' SQLite's CAST to INTEGER keeps any whole value as it is and turns a
                        ' non-numeric string into 0. So casting 5 to bit gives 5 here where SQL
                        ' Server gives 1, and 'abc' gives 0 where SQL Server raises a conversion
                        ' error.
                        sqliteType = "INTEGER"
                    ElseIf String.Equals(typName, "float", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(typName, "real", StringComparison.OrdinalIgnoreCase) Then
                        sqliteType = "REAL"
                    ElseIf typName.ToLowerInvariant().Contains("binary") OrElse String.Equals(typName, "image", StringComparison.OrdinalIgnoreCase) Then
                        sqliteType = "BLOB"
                    Else
                        ' Precision and scale are dropped with the type, and SQLite's NUMERIC
                        ' holds an integer or a floating value. So CAST(1.239 AS decimal(10,2))
                        ' gives 1.239 here, where SQL Server gives an exact 1.24.
                        sqliteType = "NUMERIC"   ' money, smallmoney, decimal, numeric
                    End If
                    t.RemoveRange(asAt + 1, e - asAt - 1)
                    t.Insert(asAt + 1, New Tok(TokKind.Word, sqliteType))
                End If
            End If
            i += 1
        End While

        ' Pass 3: '+' joining strings -> '||'; 'yyyyMMdd' next to a datetime column -> stored form.
        For i = 0 To t.Count - 1
            ' '+' becomes '||' only when an operand is recognised as text. Two string parameters
            ' or other unrecognised string operands stay '+', which SQLite adds as numbers, where
            ' SQL Server would join them.
            If t(i).IsSym("+") AndAlso (IsTextOperand(t, i - 1, True, sch) OrElse IsTextOperand(t, i + 1, False, sch)) Then
                t(i) = New Tok(TokKind.Sym, "||")
            End If
            If t(i).Kind = TokKind.Str AndAlso ReCompact.IsMatch(t(i).StrValue) AndAlso NextToDateColumn(t, i, sch) Then
                Dim d = ParseDate(t(i).StrValue)
                If d.HasValue Then t(i) = Tok.FromString(DateText(d.Value))
            End If
        Next
        DateLiteralsInInsert(t, sch)

        ' Pass 4: statement forms.
        If t.Count > 1 AndAlso t(0).IsWord("DELETE") AndAlso Not t(1).IsWord("FROM") Then t.Insert(1, New Tok(TokKind.Word, "FROM"))
        If t.Count > 1 AndAlso t(0).IsWord("INSERT") AndAlso Not t(1).IsWord("INTO") Then t.Insert(1, New Tok(TokKind.Word, "INTO"))
        If t.Count > 2 AndAlso t(0).IsWord("CREATE") AndAlso t(1).IsWord("TABLE") Then t = CreateTable(t)
        If t.Count > 3 AndAlso t(0).IsWord("ALTER") AndAlso t(1).IsWord("TABLE") Then
            t = AlterTable(t)
            ' ADD CONSTRAINT yields no statement at all. The primary key, unique, foreign key or
            ' check it defines is therefore never enforced here, unlike in SQL Server.
            If t Is Nothing Then Return res   ' nothing to run: res.Sql stays Nothing
        End If
        If t.Count > 2 AndAlso t(0).IsWord("CREATE") AndAlso (t(1).IsWord("INDEX", "UNIQUE", "CLUSTERED", "NONCLUSTERED")) Then
            t.RemoveAll(Function(x) x.IsWord("CLUSTERED", "NONCLUSTERED"))
            Dim w = t.FindLastIndex(Function(x) x.IsWord("WITH"))
            If w > 0 AndAlso w + 1 < t.Count AndAlso t(w + 1).IsSym("(") Then t.RemoveRange(w, Matching(t, w + 1) - w + 1)
        End If

        res.Sql = String.Join(" ", t.Select(Function(x) x.Text))
        ResultHints(t, sch, res.Hints)
        Return res
    End Function

    ' Types of expression columns, which SQLite does not declare: CAST/CONVERT to a type,
    ' functions of a known type, MAX/MIN/SUM/ISNULL of a column. Keyed by the alias and by
    ' the expression text (the name SQLite gives a column without alias).
    Private Sub ResultHints(t As List(Of Tok), sch As ISchemaInfo, hints As Dictionary(Of String, String))
        For i = 0 To t.Count - 2
            If t(i).Kind <> TokKind.Word OrElse Not t(i + 1).IsSym("(") Then Continue For
            Dim typ = t(i).Hint
            Dim e = Matching(t, i + 1)
            If e < 0 Then Continue For
            If typ Is Nothing Then
                Select Case t(i).Up
                    Case "LEN", "YEAR", "MONTH", "DAY", "COUNT", "CHARINDEX", "DATALENGTH"
                        typ = "int"
                    Case "GETDATE"
                        typ = "datetime"
                    Case "UPPER", "LOWER", "LTRIM", "RTRIM", "REPLACE", "SUBSTRING", "LEFT", "RIGHT", "DB_NAME"
                        typ = "nvarchar"
                    Case "MAX", "MIN", "SUM", "IFNULL"
                        ' the column inside: (col) or (A.col) or IFNULL(col, ...)
                        Dim j = i + 2
                        While j + 2 < e AndAlso t(j + 1).IsSym(".")
                            j += 2
                        End While
                        If sch IsNot Nothing AndAlso t(j).IsName AndAlso (t(j + 1).IsSym(")") OrElse (t(i).IsWord("IFNULL") AndAlso t(j + 1).IsSym(","))) Then typ = sch.ColumnType(t(j).Name)
                End Select
            End If
            If typ Is Nothing Then Continue For
            Dim span = String.Join(" ", t.GetRange(i, e - i + 1).Select(Function(x) x.Text))
            If Not hints.ContainsKey(span) Then hints(span) = typ
            Dim al = Sig(t, e + 1)
            If al IsNot Nothing AndAlso al.IsWord("AS") Then al = Sig(t, e + 2)
            If al IsNot Nothing AndAlso (al.Kind = TokKind.Quoted OrElse al.Kind = TokKind.Str OrElse (al.Kind = TokKind.Word AndAlso Not Starters.Contains(al.Text) AndAlso Not al.IsWord("FROM", "WHERE", "AND", "OR", "THEN", "ELSE", "END", "WHEN", "UNION", "ORDER", "GROUP", "INTO", "IS", "LIKE", "IN", "NOT", "BETWEEN", "ASC", "DESC", "LIMIT", "HAVING", "COLLATE"))) Then
                Dim an = If(al.Kind = TokKind.Str, al.StrValue, al.Name)
                If Not hints.ContainsKey(an) Then hints(an) = typ
            End If
        Next
    End Sub

    ' Is the operand on one side of a '+' a string (literal, text column, string function, CAST to text)?
    Private Function IsTextOperand(t As List(Of Tok), i As Integer, left As Boolean, sch As ISchemaInfo) As Boolean
        Dim k = Sig(t, i)
        If k Is Nothing Then Return False
        If k.Kind = TokKind.Str Then Return True
        If left Then
            If k.IsName AndAlso Not (Sig(t, i - 1) IsNot Nothing AndAlso Sig(t, i - 1).IsWord("AS")) Then Return sch IsNot Nothing AndAlso sch.IsTextColumn(k.Name)
            If k.IsSym(")") Then
                ' find the opening parenthesis and what stands before it
                Dim d = 0
                For j = i To 0 Step -1
                    If t(j).IsSym(")") Then d += 1
                    If t(j).IsSym("(") Then
                        d -= 1
                        If d = 0 Then
                            Dim f = Sig(t, j - 1)
                            If f Is Nothing Then Return False
                            If StringFunctions.Contains(f.Text) Then Return True
                            If f.IsWord("CAST") Then Return t(i - 1).IsWord("TEXT")
                            Return False
                        End If
                    End If
                Next
            End If
            Return False
        Else
            ' skip qualifiers: A . col
            Dim j = i
            While Sig(t, j + 1) IsNot Nothing AndAlso t(j + 1).IsSym(".") AndAlso Sig(t, j + 2) IsNot Nothing
                j += 2
            End While
            k = t(j)
            If StringFunctions.Contains(k.Text) AndAlso Sig(t, j + 1) IsNot Nothing AndAlso t(j + 1).IsSym("(") Then Return True
            If k.IsWord("CAST") AndAlso Sig(t, j + 1) IsNot Nothing AndAlso t(j + 1).IsSym("(") Then
                Dim e = Matching(t, j + 1)
                Return e > 0 AndAlso t(e - 1).IsWord("TEXT")
            End If
            Return k.IsName AndAlso sch IsNot Nothing AndAlso sch.IsTextColumn(k.Name)
        End If
    End Function

    Private Function IsCompare(k As Tok) As Boolean
        Return k IsNot Nothing AndAlso k.Kind = TokKind.Sym AndAlso (k.Text = "=" OrElse k.Text = "<" OrElse k.Text = ">" OrElse k.Text = "<=" OrElse k.Text = ">=" OrElse k.Text = "<>" OrElse k.Text = "!=")
    End Function

    ' 'yyyyMMdd' compared with (or BETWEEN ... AND next to) a datetime column.
    Private Function NextToDateColumn(t As List(Of Tok), i As Integer, sch As ISchemaInfo) As Boolean
        If sch Is Nothing Then Return False
        Dim p = Sig(t, i - 1)
        If p Is Nothing Then Return False
        If IsCompare(p) OrElse p.IsWord("BETWEEN") Then
            Dim c = Sig(t, i - 2)
            If c IsNot Nothing AndAlso c.IsName AndAlso sch.IsDateColumn(c.Name) Then Return True
        End If
        If p.IsWord("AND") AndAlso Sig(t, i - 3) IsNot Nothing AndAlso t(i - 3).IsWord("BETWEEN") Then
            Dim c = Sig(t, i - 4)
            If c IsNot Nothing AndAlso c.IsName AndAlso sch.IsDateColumn(c.Name) Then Return True
        End If
        Dim n = Sig(t, i + 1), c2 = Sig(t, i + 2)
        If IsCompare(n) AndAlso c2 IsNot Nothing AndAlso c2.IsName Then
            Dim j = i + 2
            While Sig(t, j + 1) IsNot Nothing AndAlso t(j + 1).IsSym(".") AndAlso Sig(t, j + 2) IsNot Nothing
                j += 2
            End While
            Return sch.IsDateColumn(t(j).Name)
        End If
        Return False
    End Function

    ' INSERT INTO t (cols) VALUES (...): a 'yyyyMMdd' literal going into a datetime column.
    Private Sub DateLiteralsInInsert(t As List(Of Tok), sch As ISchemaInfo)
        If sch Is Nothing OrElse t.Count < 4 OrElse Not t(0).IsWord("INSERT") Then Return
        Dim p = 1
        If t(p).IsWord("INTO") Then p += 1
        If p >= t.Count Then Return
        Dim table = t(p).Name
        p += 1
        Dim cols As List(Of String)
        If p < t.Count AndAlso t(p).IsSym("(") Then
            Dim e = Matching(t, p)
            If e < 0 Then Return
            cols = t.GetRange(p + 1, e - p - 1).Where(Function(x) x.IsName).Select(Function(x) x.Name).ToList()
            p = e + 1
        Else
            cols = sch.TableColumns(table)
        End If
        If cols Is Nothing OrElse p >= t.Count OrElse Not t(p).IsWord("VALUES") Then Return
        p += 1
        While p < t.Count AndAlso t(p).IsSym("(")
            Dim e = Matching(t, p)
            If e < 0 Then Return
            Dim n = 0, d = 0, start = p + 1
            For j = p + 1 To e
                If t(j).IsSym("(") Then d += 1
                If t(j).IsSym(")") AndAlso j < e Then d -= 1
                If d = 0 AndAlso (t(j).IsSym(",") OrElse j = e) Then
                    If j - start = 1 AndAlso t(start).Kind = TokKind.Str AndAlso n < cols.Count AndAlso sch.IsDateColumn(cols(n)) Then
                        Dim dt = ParseDate(t(start).StrValue)
                        If dt.HasValue Then t(start) = Tok.FromString(DateText(dt.Value))
                    End If
                    n += 1
                    start = j + 1
                End If
            Next
            p = e + 1
            If p < t.Count AndAlso t(p).IsSym(",") Then p += 1
        End While
    End Sub

    ' ---------------------------------------------------------------- DDL

    ' Column definition: name type[(n[,m])] ... -> SQLite column definition.
    ' Text columns get COLLATE Polish_CI_AS, datetime columns become "datetime TEXT" (text affinity),
    ' IDENTITY makes the column INTEGER PRIMARY KEY AUTOINCREMENT.
    Private Function ColumnDef(c As List(Of Tok), ByRef identity As Boolean, ByRef hasPk As Boolean) As List(Of Tok)
        Dim r As New List(Of Tok)
        r.Add(c(0))
        If c.Count = 1 Then Return r
        Dim p = 1
        Dim typ = c(p).Name
        p += 1
        Dim args As String = Nothing
        If p < c.Count AndAlso c(p).IsSym("(") Then
            Dim e = Matching(c, p)
            args = String.Join("", c.GetRange(p + 1, e - p - 1).Select(Function(x) x.Text))
            p = e + 1
        End If
        If args IsNot Nothing AndAlso args.Equals("max", StringComparison.OrdinalIgnoreCase) Then args = Nothing
        Dim rest = c.GetRange(p, c.Count - p)
        identity = False
        Dim hasCollate = False
        Dim o As New List(Of Tok)
        Dim j = 0
        While j < rest.Count
            Dim k = rest(j)
            If k.IsWord("IDENTITY") Then
                identity = True
                ' The IDENTITY seed and increment are skipped, so AUTOINCREMENT numbers each new
                ' row one past the largest key used. SQL Server starts at the seed and steps by
                ' the increment.
                If j + 1 < rest.Count AndAlso rest(j + 1).IsSym("(") Then j = Matching(rest, j + 1)
            ElseIf k.IsWord("CLUSTERED", "NONCLUSTERED", "ROWGUIDCOL", "SPARSE", "FILESTREAM") Then
                ' dropped
            ElseIf k.IsWord("NOT") AndAlso j + 2 < rest.Count AndAlso rest(j + 1).IsWord("FOR") AndAlso rest(j + 2).IsWord("REPLICATION") Then
                j += 2
            ElseIf k.IsWord("COLLATE") AndAlso j + 1 < rest.Count Then
                hasCollate = True
                Dim cn = rest(j + 1).Name.ToUpperInvariant()
                o.Add(k)
                o.Add(New Tok(TokKind.Word, If(cn.Contains("_BIN") OrElse cn.Contains("_CS"), "BINARY", "Polish_CI_AS")))
                j += 1
            Else
                If k.IsWord("PRIMARY") Then hasPk = True
                o.Add(k)
            End If
            j += 1
        End While
        If identity Then
            r.Add(New Tok(TokKind.Word, "INTEGER"))
            Dim pkAt = o.FindIndex(Function(x) x.IsWord("PRIMARY"))
            If pkAt >= 2 AndAlso o(pkAt - 2).IsWord("CONSTRAINT") Then o.RemoveRange(pkAt - 2, 2)
            o.RemoveAll(Function(x) x.IsWord("PRIMARY", "KEY"))
            r.AddRange({New Tok(TokKind.Word, "PRIMARY"), New Tok(TokKind.Word, "KEY"), New Tok(TokKind.Word, "AUTOINCREMENT")})
            r.AddRange(o)
            hasPk = False
            Return r
        End If
        If DateTypes.Contains(typ) Then
            r.Add(New Tok(TokKind.Word, typ))
            r.Add(New Tok(TokKind.Word, "TEXT"))
        Else
            ' The declared length stays only in the type name, which SQLite does not enforce. A
            ' value longer than nvarchar(n) is stored whole here, where SQL Server rejects it as
            ' truncated data.
            r.Add(New Tok(TokKind.Word, typ & If(args Is Nothing, "", "(" & args & ")")))
            If TextTypes.Contains(typ) AndAlso Not hasCollate Then
                r.Add(New Tok(TokKind.Word, "COLLATE"))
                r.Add(New Tok(TokKind.Word, "Polish_CI_AS"))
            End If
        End If
        r.AddRange(o)
        Return r
    End Function

    Private Function SplitTop(t As List(Of Tok), a As Integer, b As Integer) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim d = 0
        For i = a To b
            If t(i).IsSym("(") Then d += 1
            If t(i).IsSym(")") Then d -= 1
            If d = 0 AndAlso t(i).IsSym(",") Then
                r.Add(cur)
                cur = New List(Of Tok)
            Else
                cur.Add(t(i))
            End If
        Next
        If cur.Count > 0 Then r.Add(cur)
        Return r
    End Function

    Private Function CreateTable(t As List(Of Tok)) As List(Of Tok)
        Dim o = t.FindIndex(Function(x) x.IsSym("("))
        If o < 0 Then Return t
        Dim e = Matching(t, o)
        If e < 0 Then Return t
        Dim items = SplitTop(t, o + 1, e - 1)
        Dim cols As New List(Of List(Of Tok))
        Dim identCol As String = Nothing
        For Each it In items
            If it.Count = 0 Then Continue For
            If it(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                cols.Add(it)
            Else
                Dim ident = False, pk = False
                Dim c = ColumnDef(it, ident, pk)
                If ident Then identCol = it(0).Name
                cols.Add(c)
            End If
        Next
        Dim r As New List(Of Tok)
        r.AddRange(t.GetRange(0, o + 1))
        Dim firstItem = True
        For Each c In cols
            If c(0).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then
                c = c.Where(Function(x) Not x.IsWord("CLUSTERED", "NONCLUSTERED", "ASC")).ToList()
                Dim w = c.FindIndex(Function(x) x.IsWord("WITH"))
                If w >= 0 AndAlso w + 1 < c.Count AndAlso c(w + 1).IsSym("(") Then c.RemoveRange(w, Matching(c, w + 1) - w + 1)
                Dim pkAt = c.FindIndex(Function(x) x.IsWord("PRIMARY"))
                If pkAt >= 0 AndAlso identCol IsNot Nothing Then
                    Dim keyCols = c.Skip(pkAt).Where(Function(x) x.IsName AndAlso Not x.IsWord("PRIMARY", "KEY")).Select(Function(x) x.Name).ToList()
                    If keyCols.Count = 1 AndAlso String.Equals(keyCols(0), identCol, StringComparison.OrdinalIgnoreCase) Then Continue For
                    ' the identity column is the SQLite key: another primary key becomes UNIQUE
                    c(pkAt) = New Tok(TokKind.Word, "UNIQUE")
                    c.RemoveAt(pkAt + 1)
                End If
                ' An index declared inside CREATE TABLE is left out, so it does not exist in the
                ' SQLite file. SQL Server creates it together with the table.
                If c(0).IsWord("INDEX") Then Continue For
            End If
            If Not firstItem Then r.Add(New Tok(TokKind.Sym, ","))
            r.AddRange(c)
            firstItem = False
        Next
        r.Add(New Tok(TokKind.Sym, ")"))
        Return r
    End Function

    Private Function AlterTable(t As List(Of Tok)) As List(Of Tok)
        ' ALTER TABLE t ADD col type ... (one column); ADD CONSTRAINT ... is left out (SQLite has none).
        Dim a = t.FindIndex(Function(x) x.IsWord("ADD"))
        If a < 0 OrElse a + 1 >= t.Count Then Return t
        If t(a + 1).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Return Nothing
        Dim p = a + 1
        If t(p).IsWord("COLUMN") Then p += 1
        Dim ident = False, pk = False
        Dim r = t.GetRange(0, a + 1)
        r.Add(New Tok(TokKind.Word, "COLUMN"))
        r.AddRange(ColumnDef(t.GetRange(p, t.Count - p), ident, pk))
        Return r
    End Function
End Module
