' Stands in for SQL Server: turns the T-SQL that the program and its database script send into
' SQLite SQL (tokenizer, statement splitting and the rewrites of Common and RewriteCall).
Imports System.Text.RegularExpressions

Enum TK
    Word    ' identifier or keyword, @param, #temp
    Quoted  ' [name] or "name"
    Str     ' 'text' or N'text'
    Num
    Op
    Raw     ' SQLite text put in by the translator
End Enum

Class Tok
    Public Kind As TK
    Public Text As String
    Sub New(k As TK, s As String)
        Kind = k : Text = s
    End Sub
    Function [Is](ParamArray words() As String) As Boolean
        If Kind = TK.Word OrElse Kind = TK.Op Then
            For Each w In words
                If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End If
        Return False
    End Function
    ReadOnly Property IsName As Boolean
        Get
            Return Kind = TK.Quoted OrElse (Kind = TK.Word AndAlso Not Translator.Keywords.Contains(Text))
        End Get
    End Property
    Function Out() As String
        Select Case Kind
            Case TK.Quoted : Return """" & Text.Replace("""", """""") & """"
            Case TK.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case Else : Return Text
        End Select
    End Function
    Public Overrides Function ToString() As String
        Return Out()
    End Function
End Class

''' <summary>What the schema tells the translator: declared types of columns and functions.</summary>
Class Schema
    Public ColumnTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) ' name -> declared type, "" when tables disagree
    Public FunctionTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) ' name -> returned type
    Public ViewColumns As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase) ' view -> column -> declared type
    Shared Function IsTextType(t As String) As Boolean
        If String.IsNullOrEmpty(t) Then Return False
        Dim b = t.ToLowerInvariant()
        Return b.Contains("char") OrElse b.StartsWith("text") OrElse b.StartsWith("ntext") OrElse b = "sysname"
    End Function
End Class

Class Statement
    Public Kind As String       ' query, dml, ddl, skip, function
    Public Sql As String
    Public CurCmd As Integer    ' TDS DONE command: C1 select, C3 insert, C4 delete, C5 update
    Public Hints As New List(Of String)   ' per result column: a column whose declared type the column has
    Public Names As New List(Of String)   ' per result column: its name when the translator knows it
    Public Views As New List(Of String)   ' views the query reads
    Public ViewName As String
    Public Extra As New List(Of String)   ' more SQLite statements to run after Sql (identity triggers)
    Public FuncName, FuncParams, FuncReturns As String
End Class

Module Translator
    Public ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "select", "from", "where", "and", "or", "not", "in", "is", "null", "as", "on", "join", "inner", "left", "right", "outer",
        "cross", "full", "group", "order", "by", "having", "union", "all", "distinct", "top", "case", "when", "then", "else", "end",
        "insert", "into", "values", "update", "set", "delete", "create", "table", "view", "function", "exists", "like", "between",
        "asc", "desc", "with", "returns", "return", "begin", "primary", "key", "default", "constraint", "except", "intersect", "limit"}

    Friend Const Noname As String = "__noname"

    ' ---------- tokenizer ----------
    Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                i = If(e < 0, n, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                r.Add(New Tok(TK.Str, ReadQuoted(sql, i, "'"c)))
            ElseIf c = "["c Then
                r.Add(New Tok(TK.Quoted, ReadQuoted(sql, i, "]"c)))
            ElseIf c = """"c Then
                r.Add(New Tok(TK.Quoted, ReadQuoted(sql, i, """"c)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                r.Add(New Tok(TK.Num, sql.Substring(s, i - s)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim s = i
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".Contains(sql(i))) : i += 1 : End While
                r.Add(New Tok(TK.Word, sql.Substring(s, i - s)))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" OrElse two = "||" OrElse two = "!<" OrElse two = "!>" Then
                    r.Add(New Tok(TK.Op, two)) : i += 2
                Else
                    r.Add(New Tok(TK.Op, c.ToString())) : i += 1
                End If
            End If
        End While
        Return r
    End Function

    Private Function ReadQuoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i)) : i += 1
        End While
        Throw New SqlError("Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 105)
    End Function

    Function Join(t As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder(), prev As Tok = Nothing
        For Each x In t
            If prev IsNot Nothing AndAlso Not (x.Text = "." AndAlso x.Kind = TK.Op) AndAlso Not (prev.Text = "." AndAlso prev.Kind = TK.Op) Then sb.Append(" "c)
            sb.Append(x.Out())
            prev = x
        Next
        Return sb.ToString()
    End Function

    ' ---------- helpers ----------
    Private Function IsOp(t As List(Of Tok), i As Integer, s As String) As Boolean
        Return i >= 0 AndAlso i < t.Count AndAlso t(i).Kind = TK.Op AndAlso t(i).Text = s
    End Function
    Private Function IsW(t As List(Of Tok), i As Integer, ParamArray w() As String) As Boolean
        Return i >= 0 AndAlso i < t.Count AndAlso t(i).Kind = TK.Word AndAlso t(i).Is(w)
    End Function
    Function Close(t As List(Of Tok), open As Integer) As Integer
        Dim d = 0
        For k = open To t.Count - 1
            If IsOp(t, k, "(") Then d += 1
            If IsOp(t, k, ")") Then d -= 1 : If d = 0 Then Return k
        Next
        Throw New SqlError("Incorrect syntax: missing ')'.", 102)
    End Function
    Private Function Open(t As List(Of Tok), close As Integer) As Integer
        Dim d = 0
        For k = close To 0 Step -1
            If IsOp(t, k, ")") Then d += 1
            If IsOp(t, k, "(") Then d -= 1 : If d = 0 Then Return k
        Next
        Return 0
    End Function
    Private Function CaseEnd(t As List(Of Tok), start As Integer) As Integer
        Dim d = 0
        For k = start To t.Count - 1
            If IsW(t, k, "case") Then d += 1
            If IsW(t, k, "end") Then d -= 1 : If d = 0 Then Return k
        Next
        Return t.Count - 1
    End Function
    Private Function CaseStart(t As List(Of Tok), e As Integer) As Integer
        Dim d = 0
        For k = e To 0 Step -1
            If IsW(t, k, "end") Then d += 1
            If IsW(t, k, "case") Then d -= 1 : If d = 0 Then Return k
        Next
        Return 0
    End Function

    ' ---------- batches and statements ----------
    ''' <summary>Splits a batch into statements at semicolons and at keywords that start a statement.</summary>
    Function Split(t As List(Of Tok)) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0, whole = False
        For i = 0 To t.Count - 1
            Dim x = t(i)
            If x.Kind = TK.Op AndAlso x.Text = "(" Then depth += 1
            If x.Kind = TK.Op AndAlso x.Text = ")" Then depth -= 1
            If Not whole AndAlso depth = 0 Then
                If x.Kind = TK.Op AndAlso x.Text = ";" Then
                    If cur.Count > 0 Then res.Add(cur)
                    cur = New List(Of Tok)() : Continue For
                End If
                If cur.Count > 0 AndAlso StartsStatement(cur, t, i) Then res.Add(cur) : cur = New List(Of Tok)()
            End If
            cur.Add(x)
            If cur.Count = 2 AndAlso cur(0).Is("create", "alter") AndAlso cur(1).Is("view", "function", "procedure", "proc", "trigger") Then whole = True
        Next
        If cur.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Private Function StartsStatement(cur As List(Of Tok), t As List(Of Tok), i As Integer) As Boolean
        Dim x = t(i), prev = t(i - 1)
        If x.Kind <> TK.Word Then Return False
        Dim first = cur(0)
        If x.Is("insert", "delete", "create", "drop", "alter", "truncate", "declare", "print", "use", "exec", "execute", "if") Then
            Return Not prev.Is("on", "table", "view", "index", "function", "procedure", "trigger")
        End If
        If x.Is("update") Then Return Not prev.Is("on", "for")
        If x.Is("set") Then Return Not first.Is("update") AndAlso Not prev.Is("on", "update", "delete")
        If x.Is("select") Then
            If prev.Is("union", "all", "except", "intersect", "(") Then Return False
            If first.Is("insert") Then Return cur.Any(Function(c) c.Is("values"))
            Return True
        End If
        Return False
    End Function

    ''' <summary>Translates one statement.</summary>
    Function Translate(t As List(Of Tok), schema As Schema) As Statement
        Dim st As New Statement()
        Dim first = t(0)
        If first.Is("set", "use", "print", "go") OrElse (first.Is("begin", "commit", "rollback") AndAlso t.Count <= 3) Then
            ' SET options, USE, PRINT and short BEGIN/COMMIT/ROLLBACK statements such as BEGIN
            ' TRAN produce no SQLite statement here, whereas SQL Server executes them.
            st.Kind = "skip" : Return st
        End If
        If first.Is("create") AndAlso t.Count > 2 AndAlso t(1).Is("function") Then Return CreateFunction(t, schema)
        Common(t, schema, Nothing)
        If first.Is("select") Then
            st.Kind = "query" : st.CurCmd = &HC1
            NameColumns(t, st, schema)
        ElseIf first.Is("insert") Then
            st.Kind = "dml" : st.CurCmd = &HC3
        ElseIf first.Is("update") Then
            st.Kind = "dml" : st.CurCmd = &HC5
        ElseIf first.Is("delete") Then
            st.Kind = "dml" : st.CurCmd = &HC4
        ElseIf first.Is("truncate") Then
            st.Kind = "dml" : st.CurCmd = &HC4
            t = New List(Of Tok)(t.Skip(2)) : t.Insert(0, New Tok(TK.Raw, "DELETE FROM"))
        ElseIf first.Is("create") AndAlso t.Count > 2 AndAlso t(1).Is("table") Then
            st.Kind = "ddl"
            t = CreateTable(t, st)
        ElseIf first.Is("create") AndAlso t.Count > 2 AndAlso t(1).Is("view") Then
            st.Kind = "ddl" : st.ViewName = t(2).Text
            Dim sel = t.FindIndex(Function(x) x.Is("select"))
            If sel > 0 Then NameColumns(t, st, schema, sel, True)
        ElseIf first.Is("create") AndAlso (t(1).Is("index", "unique", "clustered", "nonclustered")) Then
            st.Kind = "ddl"
            t = CleanIndex(t)
        ElseIf first.Is("drop") AndAlso t.Count > 2 AndAlso t(1).Is("table", "view") Then
            st.Kind = "ddl"
            ' IF EXISTS is added, so dropping a table or view that does not exist succeeds
            ' silently, whereas SQL Server raises an error.
            If Not t(2).Is("if") Then t.Insert(2, New Tok(TK.Raw, "IF EXISTS"))
        ElseIf first.Is("drop") AndAlso t.Count > 2 AndAlso t(1).Is("function") Then
            st.Kind = "ddl"
            st.Sql = "DELETE FROM __stub_functions WHERE name = '" & t(t.Count - 1).Text.Replace("'", "''") & "'"
            Return st
        Else
            ' Other statements, for example DECLARE, IF, EXEC, ALTER or CREATE PROCEDURE, end here
            ' with error 156, while SQL Server runs them.
            Throw New SqlError("Incorrect syntax near '" & first.Text & "' (not supported by the stand-in).", 156)
        End If
        st.Sql = Join(t)
        Return st
    End Function

    ''' <summary>Rewrites shared by every statement: dbo., table hints, #temp, functions, dates, TOP, +.</summary>
    Sub Common(t As List(Of Tok), schema As Schema, params As Dictionary(Of String, String))
        Dim i = 0
        While i < t.Count
            Dim x = t(i)
            If (x.Kind = TK.Word OrElse x.Kind = TK.Quoted) AndAlso x.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso IsOp(t, i + 1, ".") Then
                t.RemoveRange(i, 2) : Continue While
            End If
            If IsOp(t, i, "(") AndAlso IsW(t, i + 1, "nolock", "readuncommitted", "rowlock", "updlock", "holdlock") AndAlso IsOp(t, i + 2, ")") Then
                t.RemoveRange(i, 3)
                If IsW(t, i - 1, "with") Then t.RemoveAt(i - 1)
                Continue While
            End If
            If x.Kind = TK.Word AndAlso x.Text.StartsWith("#") Then
                t(i) = New Tok(TK.Quoted, x.Text)
            ElseIf x.Kind = TK.Word AndAlso x.Text.StartsWith("@") Then
                x.Text = x.Text.ToLowerInvariant()
            ElseIf x.Kind = TK.Str Then
                x.Text = NormalDate(x.Text)
            ElseIf x.Kind = TK.Word AndAlso IsOp(t, i + 1, "(") AndAlso Not IsW(t, i - 1, "table", "into", "view", "function") Then
                RewriteCall(t, i)
            End If
            i += 1
        End While
        RemoveTop(t)
        Concat(t, schema, params)
    End Sub

    Private ReadOnly DateYmd As New Regex("^(\d{4})[/-](\d{1,2})[/-](\d{1,2})(?:[ T](\d{1,2}):(\d{2})(?::(\d{2})(?:\.\d+)?)?)?$")
    Private ReadOnly DateMdy As New Regex("^(\d{1,2})/(\d{1,2})/(\d{4})$")
    ''' <summary>'yyyy/MM/dd', 'MM/dd/yyyy' and 'yyyy-MM-dd[ hh:mm[:ss]]' become 'yyyy-MM-dd HH:mm:ss'.</summary>
    Function NormalDate(s As String) As String
        Dim m = DateYmd.Match(s)
        Dim y, mo, d, h, mi, se As Integer
        If m.Success Then
            y = m.Groups(1).Value : mo = m.Groups(2).Value : d = m.Groups(3).Value
            If m.Groups(4).Success Then h = m.Groups(4).Value : mi = m.Groups(5).Value
            If m.Groups(6).Success Then se = m.Groups(6).Value
        Else
            m = DateMdy.Match(s)
            If Not m.Success Then Return s
            mo = m.Groups(1).Value : d = m.Groups(2).Value : y = m.Groups(3).Value
        End If
        If mo < 1 OrElse mo > 12 OrElse d < 1 OrElse d > DateTime.DaysInMonth(y, mo) OrElse h > 23 OrElse mi > 59 OrElse se > 59 Then Return s
        ' Every string literal in that shape is rewritten, even one stored into a text column, and
        ' the slash form is always read month first. Fractional seconds are matched but dropped.
        ' SQL Server keeps string literals as written, follows SET DATEFORMAT and keeps
        ' milliseconds.
        Return New DateTime(y, mo, d, h, mi, se).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    Private Function TypeToSqlite(t As List(Of Tok), a As Integer, b As Integer) As String
        Dim name = If(a <= b, t(a).Text.ToLowerInvariant(), "")
        If Schema.IsTextType(name) OrElse name.Contains("date") OrElse name.Contains("time") Then Return "TEXT"
        If name.Contains("int") OrElse name = "bit" Then Return "INTEGER"
        If name = "float" OrElse name = "real" Then Return "REAL"
        Return "NUMERIC"
    End Function

    ''' <summary>ISNULL, GETDATE, LEN, CAST, CONVERT, SUBSTRING, CHARINDEX, LEFT, RIGHT, OBJECT_ID.</summary>
    Private Sub RewriteCall(t As List(Of Tok), i As Integer)
        Dim name = t(i).Text.ToLowerInvariant()
        Dim c = Close(t, i + 1)
        Select Case name
            Case "isnull" : t(i) = New Tok(TK.Raw, "ifnull")
            Case "getdate"
                t.RemoveRange(i, c - i + 1)
                ' SQLite's datetime gives whole seconds of local time, whereas GETDATE carries
                ' milliseconds.
                t.Insert(i, New Tok(TK.Raw, "datetime('now','localtime')"))
            Case "len"
                t.Insert(c, New Tok(TK.Op, ")"))
                t(i) = New Tok(TK.Raw, "length") : t.Insert(i + 2, New Tok(TK.Raw, "rtrim")) : t.Insert(i + 3, New Tok(TK.Op, "("))
            Case "substring" : t(i) = New Tok(TK.Raw, "substr")
            Case "cast"
                Dim d = 0
                For k = i + 2 To c - 1
                    If IsOp(t, k, "(") Then d += 1
                    If IsOp(t, k, ")") Then d -= 1
                    If d = 0 AndAlso IsW(t, k, "as") Then
                        ' Only the type name picks one of four SQLite affinities, so length,
                        ' precision and scale are lost. CAST(x AS varchar(3)) keeps every
                        ' character and CAST(x AS decimal(5,2)) does not round, whereas SQL Server
                        ' truncates and rounds to the declared type.
                        Dim ty = TypeToSqlite(t, k + 1, c - 1)
                        t.RemoveRange(k + 1, c - k - 1) : t.Insert(k + 1, New Tok(TK.Raw, ty))
                        Exit For
                    End If
                Next
            Case "convert"
                Dim args = TopArgs(t, i + 1, c)
                If args.Count >= 2 Then
                    Dim ty = TypeToSqlite(t, args(0).Item1, args(0).Item2)
                    Dim expr = t.GetRange(args(1).Item1, args(1).Item2 - args(1).Item1 + 1)
                    Dim style = If(args.Count > 2, t(args(2).Item1).Text, "")
                    Dim repl As New List(Of Tok)
                    ' Only these six styles are honoured, and only for a text target. Any other
                    ' style, or a style with a non-text target, becomes a plain CAST, whereas SQL
                    ' Server supports many more styles.
                    Dim fmt = If(style = "103", "%d/%m/%Y", If(style = "101", "%m/%d/%Y", If(style = "105", "%d-%m-%Y", If(style = "111", "%Y/%m/%d", If(style = "112", "%Y%m%d", If(style = "108", "%H:%M:%S", ""))))))
                    If ty = "TEXT" AndAlso fmt <> "" Then
                        repl.AddRange({New Tok(TK.Raw, "strftime"), New Tok(TK.Op, "("), New Tok(TK.Str, fmt), New Tok(TK.Op, ",")})
                        repl.AddRange(expr) : repl.Add(New Tok(TK.Op, ")"))
                    Else
                        repl.Add(New Tok(TK.Raw, "CAST")) : repl.Add(New Tok(TK.Op, "(")) : repl.AddRange(expr)
                        repl.Add(New Tok(TK.Raw, "AS " & ty)) : repl.Add(New Tok(TK.Op, ")"))
                    End If
                    t.RemoveRange(i, c - i + 1) : t.InsertRange(i, repl)
                End If
            Case "charindex"
                Dim args = TopArgs(t, i + 1, c)
                If args.Count >= 2 Then
                    Dim a = t.GetRange(args(0).Item1, args(0).Item2 - args(0).Item1 + 1)
                    Dim b = t.GetRange(args(1).Item1, args(1).Item2 - args(1).Item1 + 1)
                    Dim repl As New List(Of Tok) From {New Tok(TK.Raw, "instr"), New Tok(TK.Op, "(")}
                    ' The optional third argument of CHARINDEX, the start position, is dropped, so
                    ' the search always begins at the first character, whereas SQL Server starts
                    ' at the given position.
                    repl.AddRange(b) : repl.Add(New Tok(TK.Op, ",")) : repl.AddRange(a) : repl.Add(New Tok(TK.Op, ")"))
                    t.RemoveRange(i, c - i + 1) : t.InsertRange(i, repl)
                End If
            Case "left", "right"
                Dim args = TopArgs(t, i + 1, c)
                If args.Count = 2 Then
                    If name = "left" Then
                        t.InsertRange(args(1).Item1, {New Tok(TK.Num, "1"), New Tok(TK.Op, ",")})
                    Else
                        t.Insert(args(1).Item2 + 1, New Tok(TK.Op, ")")) : t.InsertRange(args(1).Item1, {New Tok(TK.Op, "-"), New Tok(TK.Op, "(")})
                    End If
                    t(i) = New Tok(TK.Raw, "substr")
                End If
            Case "object_id"
                If t(i + 2).Kind = TK.Str Then
                    Dim n = t(i + 2).Text, master = "sqlite_master"
                    If n.StartsWith("tempdb..", StringComparison.OrdinalIgnoreCase) Then n = n.Substring(8) : master = "sqlite_temp_master"
                    If n.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) Then n = n.Substring(4)
                    n = n.Trim("["c, "]"c)
                    t.RemoveRange(i, c - i + 1)
                    ' The id is 1000 plus the SQLite rowid, not a SQL Server object id. The
                    ' object-type argument is ignored, and a non-literal argument leaves OBJECT_ID
                    ' untouched, whereas SQL Server filters by type and accepts any expression.
                    t.Insert(i, New Tok(TK.Raw, "(SELECT 1000 + rowid FROM " & master & " WHERE type IN ('table','view') AND name = '" & n.Replace("'", "''") & "' COLLATE NOCASE)"))
                End If
        End Select
    End Sub

    ''' <summary>Ranges (first, last token) of the arguments of the call whose '(' is at open.</summary>
    Private Function TopArgs(t As List(Of Tok), open As Integer, close As Integer) As List(Of Tuple(Of Integer, Integer))
        Dim r As New List(Of Tuple(Of Integer, Integer)), d = 0, s = open + 1
        For k = open + 1 To close - 1
            If IsOp(t, k, "(") Then d += 1
            If IsOp(t, k, ")") Then d -= 1
            If d = 0 AndAlso IsOp(t, k, ",") Then r.Add(Tuple.Create(s, k - 1)) : s = k + 1
        Next
        If close - 1 >= s Then r.Add(Tuple.Create(s, close - 1))
        Return r
    End Function

    ''' <summary>SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n at the end of that SELECT.</summary>
    Private Sub RemoveTop(t As List(Of Tok))
        For i = t.Count - 1 To 0 Step -1
            If Not IsW(t, i, "select") Then Continue For
            Dim k = i + 1
            If IsW(t, k, "distinct", "all") Then k += 1
            If Not IsW(t, k, "top") Then Continue For
            Dim n As String, cnt As Integer
            If IsOp(t, k + 1, "(") Then
                n = t(k + 2).Text : cnt = 4
            Else
                n = t(k + 1).Text : cnt = 2
            End If
            Dim percent = IsW(t, k + cnt, "percent")
            If percent Then cnt += 1
            t.RemoveRange(k, cnt)
            ' TOP n PERCENT is removed without any LIMIT, so every row is returned, whereas SQL
            ' Server returns that share of the rows.
            If percent Then Continue For
            Dim d = 0, e = t.Count
            For j = k To t.Count - 1
                If IsOp(t, j, "(") Then d += 1
                If IsOp(t, j, ")") Then
                    d -= 1
                    If d < 0 Then e = j : Exit For
                End If
                If d = 0 AndAlso IsW(t, j, "union", "except", "intersect") Then e = j : Exit For
            Next
            t.Insert(e, New Tok(TK.Raw, "LIMIT " & n))
        Next
    End Sub

    ' ---------- + as concatenation ----------
    Private Sub Concat(t As List(Of Tok), schema As Schema, params As Dictionary(Of String, String))
        Dim done As New HashSet(Of Integer)
        For i = 0 To t.Count - 1
            If Not IsOp(t, i, "+") OrElse done.Contains(i) Then Continue For
            If i = 0 OrElse (t(i - 1).Kind = TK.Op AndAlso t(i - 1).Text <> ")") Then Continue For ' unary plus
            Dim ops As New List(Of Integer), text = False
            ' walk left
            Dim e = i - 1, p = i
            Do
                Dim s = OperandStart(t, e)
                If IsText(t, s, e, schema, params) Then text = True
                If s - 1 > 0 AndAlso (IsOp(t, s - 1, "+") OrElse IsOp(t, s - 1, "-")) AndAlso Not (t(s - 2).Kind = TK.Op AndAlso t(s - 2).Text <> ")") Then
                    If IsOp(t, s - 1, "+") Then ops.Add(s - 1)
                    e = s - 2
                Else
                    Exit Do
                End If
            Loop
            ' walk right
            Do
                ops.Add(p)
                Dim s = p + 1
                If s >= t.Count Then Exit Do
                Dim en = OperandEnd(t, s)
                If IsText(t, s, en, schema, params) Then text = True
                If IsOp(t, en + 1, "+") OrElse IsOp(t, en + 1, "-") Then
                    If IsOp(t, en + 1, "-") Then
                        Dim s2 = en + 2
                        If s2 >= t.Count Then Exit Do
                        Dim en2 = OperandEnd(t, s2)
                        If IsText(t, s2, en2, schema, params) Then text = True
                        If IsOp(t, en2 + 1, "+") Then p = en2 + 1 Else Exit Do
                    Else
                        p = en + 1
                    End If
                Else
                    Exit Do
                End If
            Loop
            For Each o In ops
                done.Add(o)
                ' + becomes || only when some operand is known to be text. With operands of
                ' unknown type it stays +, which SQLite evaluates numerically, whereas SQL Server
                ' chooses concatenation from the operands' actual types.
                If text Then t(o) = New Tok(TK.Op, "||")
            Next
        Next
    End Sub

    Private Function OperandStart(t As List(Of Tok), e As Integer) As Integer
        Dim k = e
        If k < 0 Then Return 0
        If IsOp(t, k, ")") Then
            k = Open(t, k)
            If k > 0 AndAlso (t(k - 1).Kind = TK.Raw OrElse (t(k - 1).Kind = TK.Word AndAlso Not Keywords.Contains(t(k - 1).Text))) Then k -= 1
        ElseIf IsW(t, k, "end") Then
            k = CaseStart(t, k)
        End If
        While k >= 2 AndAlso IsOp(t, k - 1, ".") : k -= 2 : End While
        Return k
    End Function

    Private Function OperandEnd(t As List(Of Tok), s As Integer) As Integer
        Dim k = s
        If IsOp(t, k, "-") AndAlso k + 1 < t.Count Then k += 1
        If IsW(t, k, "case") Then Return CaseEnd(t, k)
        If IsOp(t, k, "(") Then Return Close(t, k)
        If IsOp(t, k + 1, "(") AndAlso (t(k).Kind = TK.Word OrElse t(k).Kind = TK.Raw) Then Return Close(t, k + 1)
        While IsOp(t, k + 1, ".") AndAlso k + 2 < t.Count : k += 2 : End While
        Return k
    End Function

    Private ReadOnly TextFunctions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "char", "nchar", "ltrim", "rtrim", "trim", "upper", "lower", "substr", "substring", "replace", "space", "str", "reverse", "left", "right", "strftime"}

    ''' <summary>Whether the operand t(s..e) is text: a string literal, a text function, a text column.</summary>
    Private Function IsText(t As List(Of Tok), s As Integer, e As Integer, schema As Schema, params As Dictionary(Of String, String)) As Boolean
        If s > e OrElse s < 0 OrElse e >= t.Count Then Return False
        Dim x = t(s)
        If s = e OrElse (IsOp(t, e - 1, ".") AndAlso Not IsOp(t, e, ")")) Then
            Dim last = t(e)
            If last.Kind = TK.Str Then Return True
            If last.Kind = TK.Word AndAlso last.Text.StartsWith("@") Then
                Return params IsNot Nothing AndAlso params.ContainsKey(last.Text) AndAlso Schema.IsTextType(params(last.Text))
            End If
            If last.Kind = TK.Word OrElse last.Kind = TK.Quoted Then
                Dim ty As String = Nothing
                Return schema IsNot Nothing AndAlso schema.ColumnTypes.TryGetValue(last.Text, ty) AndAlso Schema.IsTextType(ty)
            End If
            Return False
        End If
        If IsOp(t, s, "(") AndAlso Close(t, s) = e Then Return IsTextExpr(t, s + 1, e - 1, schema, params)
        If IsW(t, s, "case") Then
            Dim d = 0
            For k = s + 1 To e - 1
                If IsW(t, k, "case") Then d += 1
                If IsW(t, k, "end") Then d -= 1
                If d = 0 AndAlso IsW(t, k, "then", "else") Then
                    Dim en = OperandEnd(t, k + 1)
                    If IsText(t, k + 1, en, schema, params) Then Return True
                End If
            Next
            Return False
        End If
        If (x.Kind = TK.Word OrElse x.Kind = TK.Raw) AndAlso IsOp(t, s + 1, "(") Then
            Dim name = x.Text
            If TextFunctions.Contains(name) Then Return True
            If name.Equals("cast", StringComparison.OrdinalIgnoreCase) Then Return t(e - 1).Kind = TK.Raw AndAlso t(e - 1).Text.EndsWith("TEXT")
            If name.Equals("ifnull", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("coalesce", StringComparison.OrdinalIgnoreCase) Then
                For Each a In TopArgs(t, s + 1, e)
                    If IsTextExpr(t, a.Item1, a.Item2, schema, params) Then Return True
                Next
                Return False
            End If
            Dim ft As String = Nothing
            Return schema IsNot Nothing AndAlso schema.FunctionTypes.TryGetValue(name, ft) AndAlso Schema.IsTextType(ft)
        End If
        Return False
    End Function

    Private Function IsTextExpr(t As List(Of Tok), s As Integer, e As Integer, schema As Schema, params As Dictionary(Of String, String)) As Boolean
        If s > e Then Return False
        If IsW(t, s, "select") Then
            Dim d = 0, f = e + 1
            For k = s + 1 To e
                If IsOp(t, k, "(") Then d += 1
                If IsOp(t, k, ")") Then d -= 1
                If d = 0 AndAlso (IsW(t, k, "from", "where") OrElse IsOp(t, k, ",")) Then f = k : Exit For
            Next
            Return IsTextExpr(t, s + 1, f - 1, schema, params)
        End If
        Dim p = s
        Do
            Dim en = Math.Min(OperandEnd(t, p), e)
            If IsText(t, p, en, schema, params) Then Return True
            If en + 1 <= e AndAlso (IsOp(t, en + 1, "+") OrElse IsOp(t, en + 1, "||") OrElse IsOp(t, en + 1, "-")) Then
                If IsOp(t, en + 1, "||") Then Return True
                p = en + 2
            Else
                Return False
            End If
        Loop
    End Function

    ' ---------- result column names ----------
    ''' <summary>Gives unnamed expression columns an empty name (as SQL Server does) and notes type hints.</summary>
    Private Sub NameColumns(t As List(Of Tok), st As Statement, schema As Schema, Optional sel As Integer = 0, Optional view As Boolean = False)
        Dim a = sel + 1, star = False
        If IsW(t, a, "distinct", "all") Then a += 1
        Dim d = 0, items As New List(Of Tuple(Of Integer, Integer)), s = a, e = t.Count
        For k = a To t.Count - 1
            If IsOp(t, k, "(") Then d += 1
            If IsOp(t, k, ")") Then d -= 1
            If d = 0 AndAlso (IsW(t, k, "from", "where", "group", "order", "union", "except", "intersect", "having", "into") OrElse (t(k).Kind = TK.Raw AndAlso t(k).Text.StartsWith("LIMIT"))) Then e = k : Exit For
            If d = 0 AndAlso IsOp(t, k, ",") Then items.Add(Tuple.Create(s, k - 1)) : s = k + 1
        Next
        items.Add(Tuple.Create(s, e - 1))
        For j = items.Count - 1 To 0 Step -1
            Dim i1 = items(j).Item1, i2 = items(j).Item2
            If i2 < i1 Then Continue For
            Dim last = t(i2), exprEnd = i2, named = False
            If (last.Kind = TK.Quoted OrElse last.Kind = TK.Str OrElse (last.Kind = TK.Word AndAlso last.IsName)) AndAlso i2 > i1 Then
                If IsW(t, i2 - 1, "as") Then
                    named = True : exprEnd = i2 - 2
                ElseIf Not IsOp(t, i2 - 1, ".") AndAlso (t(i2 - 1).Kind <> TK.Op OrElse t(i2 - 1).Text = ")") AndAlso Not (t(i2 - 1).Kind = TK.Word AndAlso Keywords.Contains(t(i2 - 1).Text)) Then
                    named = True : exprEnd = i2 - 1
                End If
                If named AndAlso last.Kind = TK.Str Then t(i2) = New Tok(TK.Quoted, last.Text)
            End If
            Dim hint = HintOf(t, i1, exprEnd)
            If exprEnd = i1 AndAlso (t(i1).Kind = TK.Quoted OrElse t(i1).IsName OrElse IsOp(t, i1, "*")) Then named = True
            If exprEnd >= i1 + 2 AndAlso IsOp(t, exprEnd - 1, ".") AndAlso (exprEnd - i1 = 2 OrElse IsOp(t, exprEnd, "*")) Then named = True
            If IsOp(t, i2, "*") Then star = True
            If Not named AndAlso Not view Then t.InsertRange(i2 + 1, {New Tok(TK.Word, "AS"), New Tok(TK.Quoted, Noname)})
            st.Hints.Insert(0, hint)
            st.Names.Insert(0, If(named, t(i2).Text, ""))
        Next
        If star Then st.Hints.Clear()
        st.Views = t.Where(Function(x) (x.Kind = TK.Word OrElse x.Kind = TK.Quoted) AndAlso schema IsNot Nothing AndAlso schema.ViewColumns.ContainsKey(x.Text)).Select(Function(x) x.Text).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
    End Sub

    ''' <summary>The column whose declared type an expression has: col, t.col, ISNULL(col, 0), SUM(col), a + b.</summary>
    Private Function HintOf(t As List(Of Tok), s As Integer, e As Integer) As String
        While s < e AndAlso IsOp(t, s, "(") AndAlso Close(t, s) = e : s += 1 : e -= 1 : End While
        If s > e Then Return ""
        If s = e Then Return If(t(s).Kind = TK.Quoted OrElse t(s).IsName, t(s).Text, "")
        If IsW(t, s, "select") Then
            Dim f = t.FindIndex(s, e - s + 1, Function(x) x.Is("from"))
            Return If(f > s + 1, HintOf(t, s + 1, f - 1), "")
        End If
        If (t(s).Kind = TK.Word OrElse t(s).Kind = TK.Raw) AndAlso IsOp(t, s + 1, "(") AndAlso Close(t, s + 1) = e AndAlso
            New String() {"ifnull", "coalesce", "max", "min", "sum", "abs", "round"}.Contains(t(s).Text.ToLowerInvariant()) Then
            Dim args = TopArgs(t, s + 1, e)
            Return If(args.Count > 0, HintOf(t, args(0).Item1, args(0).Item2), "")
        End If
        Dim first = ""
        For k = s To e
            Dim x = t(k)
            If x.Kind = TK.Num OrElse (x.Kind = TK.Op AndAlso "+-*/().".Contains(x.Text)) Then Continue For
            If Not (x.Kind = TK.Quoted OrElse x.IsName) OrElse IsOp(t, k + 1, "(") Then Return ""
            If first = "" AndAlso Not IsOp(t, k + 1, ".") Then first = x.Text
        Next
        Return first
    End Function

    ' ---------- DDL ----------
    Private Function CreateTable(t As List(Of Tok), st As Statement) As List(Of Tok)
        Dim name = t(2)
        Dim temp = name.Text.StartsWith("#")
        Dim open = 3
        While open < t.Count AndAlso Not IsOp(t, open, "(") : open += 1 : End While
        Dim close = Translator.Close(t, open)
        Dim defs As New List(Of List(Of Tok)), cur As New List(Of Tok), d = 0
        For k = open + 1 To close - 1
            If IsOp(t, k, "(") Then d += 1
            If IsOp(t, k, ")") Then d -= 1
            If d = 0 AndAlso IsOp(t, k, ",") Then defs.Add(cur) : cur = New List(Of Tok)() : Continue For
            cur.Add(t(k))
        Next
        If cur.Count > 0 Then defs.Add(cur)
        Dim outp As New List(Of Tok) From {New Tok(TK.Raw, If(temp, "CREATE TEMP TABLE", "CREATE TABLE")), New Tok(TK.Quoted, name.Text), New Tok(TK.Op, "(")}
        Dim identity As String = Nothing
        For Each df In defs
            If outp.Count > 3 Then outp.Add(New Tok(TK.Op, ","))
            Clean(df)
            If df(0).Is("constraint", "primary", "unique", "foreign", "check") Then
                outp.AddRange(df) : Continue For
            End If
            ' column: name type [(args)] constraints
            Dim col As New List(Of Tok) From {New Tok(TK.Quoted, df(0).Text)}
            Dim ty = df(1).Text, k = 2
            If IsOp(df, 2, "(") Then
                Dim c = Translator.Close(df, 2)
                If Not df.GetRange(3, c - 3).Any(Function(x) x.Is("max")) Then ty &= Join(df.GetRange(2, c - 1))
                k = c + 1
            End If
            ' The length survives only in the declared type text. SQLite does not enforce it, so a
            ' longer string is stored whole, where SQL Server raises a truncation error.
            col.Add(New Tok(TK.Raw, ty.Replace(" ", "")))
            Dim isText = Schema.IsTextType(ty), hasCollate = False, isIdentity = df.Any(Function(x) x.Is("identity"))
            While k < df.Count
                If df(k).Is("identity") Then
                    identity = df(0).Text
                    k += 1
                    ' The seed and increment of IDENTITY(seed, increment) are skipped. The trigger
                    ' numbers rows as the current maximum plus one, so the sequence starts at 1,
                    ' steps by 1 and reuses values after the highest rows are deleted, unlike SQL
                    ' Server.
                    If IsOp(df, k, "(") Then k = Translator.Close(df, k) + 1
                    Continue While
                End If
                If isIdentity AndAlso df(k).Is("not") AndAlso IsW(df, k + 1, "null") Then k += 2 : Continue While
                If df(k).Is("collate") Then
                    ' Any named collation becomes NOCASE, so even a case-sensitive collation
                    ' compares case-insensitively here, unlike SQL Server.
                    col.Add(New Tok(TK.Raw, "COLLATE NOCASE")) : hasCollate = True : k += 2 : Continue While
                End If
                If df(k).Is("default") AndAlso k + 1 < df.Count AndAlso (df(k + 1).Kind = TK.Word OrElse df(k + 1).Kind = TK.Raw) AndAlso Not df(k + 1).Is("null") Then
                    Dim en = OperandEnd(df, k + 1)
                    col.Add(df(k)) : col.Add(New Tok(TK.Op, "("))
                    col.AddRange(df.GetRange(k + 1, en - k)) : col.Add(New Tok(TK.Op, ")"))
                    k = en + 1 : Continue While
                End If
                col.Add(df(k)) : k += 1
            End While
            ' NOCASE folds case only for ASCII letters, whereas SQL Server's case-insensitive
            ' collations also ignore case for accented and other non-ASCII letters.
            If isText AndAlso Not hasCollate Then col.Insert(2, New Tok(TK.Raw, "COLLATE NOCASE"))
            outp.AddRange(col)
        Next
        outp.Add(New Tok(TK.Op, ")"))
        If identity IsNot Nothing Then
            Dim tn = New Tok(TK.Quoted, name.Text).Out(), cn = New Tok(TK.Quoted, identity).Out()
            ' The trigger fires only when the identity column is NULL, so an insert that supplies
            ' a value keeps it without the IDENTITY_INSERT setting that SQL Server requires.
            st.Extra.Add("CREATE " & If(temp, "TEMP ", "") & "TRIGGER " & New Tok(TK.Quoted, "__identity_" & name.Text).Out() & " AFTER INSERT ON " & tn &
                         " WHEN new." & cn & " IS NULL BEGIN UPDATE " & tn & " SET " & cn & " = (SELECT ifnull(max(" & cn & "), 0) + 1 FROM " & tn & ") WHERE rowid = new.rowid; END")
        End If
        Return outp
    End Function

    ''' <summary>Drops CLUSTERED, WITH (index options), ON [filegroup] and such from DDL.</summary>
    Private Sub Clean(t As List(Of Tok))
        Dim i = 0
        While i < t.Count
            If t(i).Is("clustered", "nonclustered", "rowguidcol") Then t.RemoveAt(i) : Continue While
            If t(i).Is("not") AndAlso IsW(t, i + 1, "for") AndAlso IsW(t, i + 2, "replication") Then t.RemoveRange(i, 3) : Continue While
            If t(i).Is("with") AndAlso IsOp(t, i + 1, "(") Then t.RemoveRange(i, Close(t, i + 1) - i + 1) : Continue While
            If t(i).Is("on", "textimage_on") AndAlso i + 1 < t.Count AndAlso t(i + 1).Text.Equals("primary", StringComparison.OrdinalIgnoreCase) Then t.RemoveRange(i, 2) : Continue While
            i += 1
        End While
    End Sub

    Private Function CleanIndex(t As List(Of Tok)) As List(Of Tok)
        Dim r = New List(Of Tok)(t)
        Clean(r)
        If Not r.Any(Function(x) x.Is("exists")) Then
            Dim k = r.FindIndex(Function(x) x.Is("index"))
            ' IF NOT EXISTS makes re-creating an existing index a silent no-op, whereas SQL Server
            ' raises an error.
            r.Insert(k + 1, New Tok(TK.Raw, "IF NOT EXISTS"))
        End If
        Return r
    End Function

    ''' <summary>CREATE FUNCTION dbo.X(@a int, ...) RETURNS type AS BEGIN RETURN (SELECT ...) END</summary>
    Private Function CreateFunction(t As List(Of Tok), schema As Schema) As Statement
        Dim st As New Statement With {.Kind = "function"}
        Dim k = 2
        If t(k).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso IsOp(t, k + 1, ".") Then k += 2
        st.FuncName = t(k).Text
        Dim open = k + 1, close = Translator.Close(t, open)
        Dim params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), names As New List(Of String)
        For Each a In TopArgs(t, open, close)
            Dim pn = t(a.Item1).Text.ToLowerInvariant()
            params(pn) = t(a.Item1 + 1).Text : names.Add(pn)
        Next
        st.FuncParams = String.Join(",", names)
        Dim r = close + 1
        If Not IsW(t, r, "returns") Then Throw New SqlError("CREATE FUNCTION: RETURNS expected.", 102)
        st.FuncReturns = t(r + 1).Text
        Dim ret = t.FindIndex(r, Function(x) x.Is("return"))
        Dim last = t.FindLastIndex(Function(x) x.Is("end"))
        If ret < 0 OrElse last < ret Then Throw New SqlError("CREATE FUNCTION: only RETURN (SELECT ...) bodies are supported.", 102)
        Dim body = t.GetRange(ret + 1, last - ret - 1)
        If body.Count > 0 AndAlso IsOp(body, body.Count - 1, ";") Then body.RemoveAt(body.Count - 1)
        While body.Count > 1 AndAlso IsOp(body, 0, "(") AndAlso Translator.Close(body, 0) = body.Count - 1
            body = body.GetRange(1, body.Count - 2)
        End While
        Common(body, schema, params)
        st.Sql = If(IsW(body, 0, "select"), "", "SELECT ") & Join(body)
        Return st
    End Function
End Module

Class SqlError
    Inherits Exception
    Public Number As Integer
    Sub New(msg As String, Optional num As Integer = 50000)
        MyBase.New(msg)
        Number = num
    End Sub
End Class
