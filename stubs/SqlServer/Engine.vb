' Stands in for SQL Server: runs translated T-SQL on SQLite, one database file per catalog, and
' gives each result column a SQL Server type (from the declared type, else from the values).
Imports System.Globalization

''' <summary>
''' A T-SQL batch is split, translated against a cached schema and run on one SQLite connection per
''' session, and each query's columns are then typed and their values converted to matching .NET
''' values. The schema and the registered functions are rebuilt only when the catalog's version has
''' moved on.
''' </summary>
Enum ColType
    TinyInt
    SmallInt
    Int
    BigInt
    Bit
    Float
    Real
    [Decimal]
    DateTime
    NVarChar
End Enum

Class Column
    Public Name As String
    Public Type As ColType
    Public Precision As Byte = 18, Scale As Byte
    Public Max As Boolean   ' nvarchar(max)
End Class

Class Result
    Public Kind As String   ' rows, count, done, error
    Public Columns As List(Of Column)
    Public Rows As New List(Of Object())
    Public Count As Long
    Public CurCmd As Integer
    Public Message As String
    Public Number As Integer
End Class

''' <summary>One catalog: its SQLite file and what the translator knows of its schema.</summary>
Class Catalog
    Shared ReadOnly All As New Dictionary(Of String, Catalog)(StringComparer.OrdinalIgnoreCase)
    Public Name, Path As String
    Public Version As Integer = 1
    Private schemaCache As Schema, schemaVersion As Integer

    Shared Function Open(name As String) As Catalog
        ' Only letters, digits, underscores and hyphens pass in this stub, while SQL Server also
        ' accepts other database names, such as ones with spaces.
        If String.IsNullOrEmpty(name) OrElse Not name.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c) Then
            Throw New SqlError("Cannot open database """ & name & """ requested by the login. The login failed.", 4060)
        End If
        SyncLock All
            Dim c As Catalog = Nothing
            If All.TryGetValue(name, c) AndAlso File.Exists(c.Path) Then Return c
            c = New Catalog With {.Name = name, .Path = IO.Path.Combine(Settings.DataDir, name & ".db")}
            ' A database that does not exist is built from the script here, where SQL Server
            ' refuses the login with error 4060.
            If Not File.Exists(c.Path) Then c.Create()
            All(name) = c
            Return c
        End SyncLock
    End Function

    ''' <summary>Builds the file from the database script, batch by batch at GO lines.</summary>
    Private Sub Create()
        Directory.CreateDirectory(Settings.DataDir)
        Dim tmp = Path & ".new"
        If File.Exists(tmp) Then File.Delete(tmp)
        Dim real = Path
        Path = tmp
        Using s As New DbSession(Me)
            s.Run("PRAGMA journal_mode=WAL")
            s.Run("BEGIN")
            s.Run("CREATE TABLE __stub_functions (name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, returns TEXT, body TEXT)")
            s.Run("CREATE TABLE __stub_viewcols (view TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, decl TEXT)")
            s.Run("CREATE VIEW sysobjects AS SELECT name COLLATE NOCASE AS name, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type, 1 AS uid, 1000 + rowid AS id " &
                  "FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\_\_stub%' ESCAPE '\'")
            If File.Exists(Settings.Script) Then
                Dim n = 0, failed = 0
                For Each batch In SplitGo(File.ReadAllText(Settings.Script))
                    n += 1
                    For Each r In s.Execute(batch)
                        If r.Kind = "error" Then
                            failed += 1
                            Console.Error.WriteLine("script batch " & n & ": " & r.Message & " :: " & Excerpt(batch))
                        End If
                    Next
                Next
                Console.WriteLine("catalog " & Name & " created from " & Settings.Script & " (" & n & " batches, " & failed & " errors)")
                Console.Out.Flush()
            Else
                Console.Error.WriteLine("script not found: " & Settings.Script & "; catalog " & Name & " is empty")
            End If
            s.Run("COMMIT")
        End Using
        SqliteConnection.ClearAllPools()
        File.Move(tmp, real)
        For Each ext In {"-wal", "-shm"}
            If File.Exists(tmp & ext) Then File.Delete(tmp & ext)
        Next
        Path = real
    End Sub

    Private Shared Function Excerpt(s As String) As String
        s = s.Trim().Replace(vbCr, "").Replace(vbLf, " ")
        Return If(s.Length > 120, s.Substring(0, 120) & "...", s)
    End Function

    Shared Function SplitGo(script As String) As List(Of String)
        Dim r As New List(Of String), cur As New StringBuilder()
        For Each line In script.Replace(vbCrLf, vbLf).Split(vbLf)
            ' Only a line that is exactly GO ends a batch, so a line such as "GO 2" stays in the
            ' batch text, unlike sqlcmd, which runs the batch again.
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                If cur.ToString().Trim() <> "" Then r.Add(cur.ToString())
                cur.Clear()
            Else
                cur.Append(line).Append(vbLf)
            End If
        Next
        If cur.ToString().Trim() <> "" Then r.Add(cur.ToString())
        Return r
    End Function

    Sub Changed()
        SyncLock Me
            Version += 1
        End SyncLock
    End Sub

    ''' <summary>Declared column types of all tables and views, and the functions' returned types.</summary>
    Function GetSchema(conn As SqliteConnection) As Schema
        SyncLock Me
            If schemaCache IsNot Nothing AndAlso schemaVersion = Version Then Return schemaCache
            Dim sc As New Schema()
            Dim names As New List(Of String)
            Using cmd = conn.CreateCommand()
                cmd.CommandText = "SELECT name FROM sqlite_master WHERE type IN ('table','view')"
                Using r = cmd.ExecuteReader()
                    While r.Read() : names.Add(r.GetString(0)) : End While
                End Using
                For Each n In names
                    cmd.CommandText = "SELECT name, type FROM pragma_table_info('" & n.Replace("'", "''") & "')"
                    Try
                        Using r = cmd.ExecuteReader()
                            While r.Read()
                                Dim cn = r.GetString(0), ct = If(r.IsDBNull(1), "", r.GetString(1)), old As String = Nothing
                                If ct = "" Then Continue While
                                ' Types are keyed by column name alone, so same-named columns of
                                ' different types in two tables are left untyped and fall back to
                                ' their values, unlike SQL Server, which types each column from
                                ' its own table.
                                If sc.ColumnTypes.TryGetValue(cn, old) AndAlso Not SameType(old, ct) Then ct = ""
                                sc.ColumnTypes(cn) = ct
                            End While
                        End Using
                    Catch ex As SqliteException
                        ' a view that no longer compiles has no columns to offer
                    End Try
                Next
                cmd.CommandText = "SELECT name, returns FROM __stub_functions"
                Using r = cmd.ExecuteReader()
                    While r.Read() : sc.FunctionTypes(r.GetString(0)) = r.GetString(1) : End While
                End Using
                cmd.CommandText = "SELECT view, col, decl FROM __stub_viewcols"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        If Not sc.ViewColumns.ContainsKey(r.GetString(0)) Then sc.ViewColumns(r.GetString(0)) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        sc.ViewColumns(r.GetString(0))(r.GetString(1)) = r.GetString(2)
                        If Not sc.ColumnTypes.ContainsKey(r.GetString(1)) Then sc.ColumnTypes(r.GetString(1)) = r.GetString(2)
                    End While
                End Using
            End Using
            schemaCache = sc : schemaVersion = Version
            Return sc
        End SyncLock
    End Function

    Private Shared Function SameType(a As String, b As String) As Boolean
        Dim ca = DbSession.TypeOfDecl(a), cb = DbSession.TypeOfDecl(b)
        Return ca IsNot Nothing AndAlso cb IsNot Nothing AndAlso ca.Type = cb.Type AndAlso ca.Scale = cb.Scale
    End Function
End Class

''' <summary>One client connection's SQLite connection: temp tables, transaction, functions.</summary>
Class DbSession
    Implements IDisposable
    Public ReadOnly Cat As Catalog
    Public Conn As SqliteConnection
    Public InTransaction As Boolean
    Private funcVersion As Integer = -1

    Sub New(c As Catalog)
        Cat = c
        Conn = New SqliteConnection("Data Source=" & c.Path & ";Pooling=False;Default Timeout=30")
        Conn.Open()
        Run("PRAGMA busy_timeout=30000")
        Run("PRAGMA synchronous=NORMAL")
        Run("PRAGMA case_sensitive_like=OFF")
    End Sub

    Sub Run(sql As String)
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Conn.Dispose()
    End Sub

    Sub BeginTransaction()
        ' A nested BEGIN is ignored and one COMMIT ends everything, unlike SQL Server, where each
        ' BEGIN TRANSACTION raises @@TRANCOUNT and only the outermost COMMIT commits.
        If Not InTransaction Then Run("BEGIN")
        InTransaction = True
    End Sub

    Sub EndTransaction(commit As Boolean)
        If InTransaction Then
            Try
                Run(If(commit, "COMMIT", "ROLLBACK"))
            Catch ex As SqliteException When Not commit
                ' SQLite has already rolled back
            End Try
        End If
        InTransaction = False
    End Sub

    ''' <summary>The reset of a pooled connection: drops #temp tables and ends a transaction.</summary>
    Sub Reset()
        EndTransaction(False)
        Dim temps As New List(Of String)
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = "SELECT name FROM sqlite_temp_master WHERE type = 'table'"
            Using r = cmd.ExecuteReader()
                While r.Read() : temps.Add(r.GetString(0)) : End While
            End Using
        End Using
        For Each t In temps
            Run("DROP TABLE temp.""" & t.Replace("""", """""") & """")
        Next
    End Sub

    ''' <summary>Runs a T-SQL batch; stops at the first error, which is the last result.</summary>
    Function Execute(batch As String, Optional params As Dictionary(Of String, Object) = Nothing) As List(Of Result)
        Dim results As New List(Of Result), st As Statement = Nothing
        Try
            RegisterFunctions()
            For Each part In Translator.Split(Translator.Tokenize(batch))
                st = Nothing
                st = Translator.Translate(part, Cat.GetSchema(Conn))
                results.Add(RunStatement(st, params))
            Next
        Catch ex As SqlError
            results.Add(New Result With {.Kind = "error", .Message = ex.Message, .Number = ex.Number})
        Catch ex As SqliteException
            ' Unmapped SQLite errors all get number 50000 and keep SQLite's text, and any error
            ' ends the whole batch here, where SQL Server ends only the statement for errors such
            ' as a unique key violation.
            Dim m = SqliteMessage(ex), num = 50000
            If m.StartsWith("no such table: ") Then m = "Invalid object name '" & m.Substring(15) & "'." : num = 208
            If m.StartsWith("no such column: ") Then m = "Invalid column name '" & m.Substring(16) & "'." : num = 207
            If m.StartsWith("UNIQUE constraint failed") Then num = 2627
            results.Add(New Result With {.Kind = "error", .Message = m, .Number = num})
            If Settings.Verbose AndAlso st IsNot Nothing Then Console.WriteLine("  sqlite: " & st.Sql)
        End Try
        Return results
    End Function

    Private Shared Function SqliteMessage(ex As SqliteException) As String
        Dim m = ex.Message
        If m.StartsWith("SQLite Error ") AndAlso m.Contains(": '") Then m = m.Substring(m.IndexOf(": '") + 3).TrimEnd("."c).TrimEnd("'"c)
        Return m
    End Function

    Private Function RunStatement(st As Statement, params As Dictionary(Of String, Object)) As Result
        Select Case st.Kind
            Case "skip"
                Return New Result With {.Kind = "done"}
            Case "function"
                Using cmd = Conn.CreateCommand()
                    cmd.CommandText = "INSERT OR REPLACE INTO __stub_functions (name, params, returns, body) VALUES (@n, @p, @r, @b)"
                    cmd.Parameters.AddWithValue("@n", st.FuncName)
                    cmd.Parameters.AddWithValue("@p", st.FuncParams)
                    cmd.Parameters.AddWithValue("@r", st.FuncReturns)
                    cmd.Parameters.AddWithValue("@b", st.Sql)
                    cmd.ExecuteNonQuery()
                End Using
                Cat.Changed()
                RegisterFunctions()
                Return New Result With {.Kind = "done"}
        End Select
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = st.Sql
            If params IsNot Nothing Then
                For Each kv In params
                    If st.Sql.Contains(kv.Key, StringComparison.OrdinalIgnoreCase) Then cmd.Parameters.AddWithValue(kv.Key, If(kv.Value, DBNull.Value))
                Next
            End If
            If st.Kind = "query" Then Return Query(cmd, st)
            Dim n = cmd.ExecuteNonQuery()
            For Each x In st.Extra : Run(x) : Next
            If st.Kind = "ddl" Then
                If st.ViewName IsNot Nothing Then SaveViewColumns(st)
                Cat.Changed()
                Return New Result With {.Kind = "done"}
            End If
            Return New Result With {.Kind = "count", .Count = Math.Max(n, 0), .CurCmd = st.CurCmd}
        End Using
    End Function

    ''' <summary>Keeps the declared types of a view's expression columns (ISNULL(col, 0) AS x has col's type).</summary>
    Private Sub SaveViewColumns(st As Statement)
        Dim sc = Cat.GetSchema(Conn)
        Run("DELETE FROM __stub_viewcols WHERE view = '" & st.ViewName.Replace("'", "''") & "'")
        For i = 0 To Math.Min(st.Names.Count, st.Hints.Count) - 1
            Dim decl As String = Nothing
            If st.Names(i) = "" OrElse st.Hints(i) = "" OrElse Not sc.ColumnTypes.TryGetValue(st.Hints(i), decl) OrElse decl = "" Then Continue For
            Using cmd = Conn.CreateCommand()
                cmd.CommandText = "INSERT INTO __stub_viewcols (view, col, decl) VALUES (@v, @c, @d)"
                cmd.Parameters.AddWithValue("@v", st.ViewName)
                cmd.Parameters.AddWithValue("@c", st.Names(i))
                cmd.Parameters.AddWithValue("@d", decl)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Function Query(cmd As SqliteCommand, st As Statement) As Result
        Dim res As New Result With {.Kind = "rows", .CurCmd = &HC1, .Columns = New List(Of Column)}
        Dim decls As New List(Of String)
        Using r = cmd.ExecuteReader()
            For i = 0 To r.FieldCount - 1
                Dim d = If(r.Handle Is Nothing, Nothing, SQLitePCL.raw.sqlite3_column_decltype(r.Handle, i).utf8_to_string())
                If String.IsNullOrEmpty(d) AndAlso i < st.Hints.Count AndAlso st.Hints(i) <> "" Then Cat.GetSchema(Conn).ColumnTypes.TryGetValue(st.Hints(i), d)
                For Each v In st.Views
                    If String.IsNullOrEmpty(d) Then Cat.GetSchema(Conn).ViewColumns(v).TryGetValue(r.GetName(i), d)
                Next
                decls.Add(d)
                Dim name = r.GetName(i)
                res.Columns.Add(New Column With {.Name = If(name = Translator.Noname, "", name)})
            Next
            While r.Read()
                Dim row(r.FieldCount - 1) As Object
                r.GetValues(row)
                res.Rows.Add(row)
            End While
        End Using
        For i = 0 To res.Columns.Count - 1
            Dim c = TypeOfDecl(decls(i))
            If c Is Nothing Then c = TypeOfValues(res.Rows, i)
            c.Name = res.Columns(i).Name
            res.Columns(i) = c
            For Each row In res.Rows
                row(i) = Convert(row(i), c)
            Next
            Dim k = i
            ' Here nvarchar(max) is chosen from the returned values, so the same column can change
            ' type between queries, while SQL Server reports the declared type whatever the rows
            ' hold.
            If c.Type = ColType.NVarChar Then c.Max = res.Rows.Any(Function(row) row(k) IsNot Nothing AndAlso CStr(row(k)).Length > 4000)
        Next
        res.Count = res.Rows.Count
        Return res
    End Function

    ''' <summary>The SQL Server type of a declared type, or Nothing when it is not one.</summary>
    Shared Function TypeOfDecl(decl As String) As Column
        If String.IsNullOrEmpty(decl) Then Return Nothing
        Dim d = decl.ToLowerInvariant().Replace(" ", ""), args As String() = {}
        Dim p = d.IndexOf("("c)
        If p > 0 Then args = d.Substring(p + 1).TrimEnd(")"c).Split(","c) : d = d.Substring(0, p)
        Select Case d
            Case "int", "integer" : Return New Column With {.Type = ColType.Int}
            Case "bigint" : Return New Column With {.Type = ColType.BigInt}
            Case "smallint" : Return New Column With {.Type = ColType.SmallInt}
            Case "tinyint" : Return New Column With {.Type = ColType.TinyInt}
            Case "bit" : Return New Column With {.Type = ColType.Bit}
            ' float(n) with n up to 24 is real in SQL Server but is reported as float here.
            Case "float", "double" : Return New Column With {.Type = ColType.Float}
            Case "real" : Return New Column With {.Type = ColType.Real}
            ' money, date, datetime2, uniqueidentifier and xml are reported as decimal, datetime
            ' or nvarchar here, not as their own SQL Server types.
            Case "money", "smallmoney" : Return New Column With {.Type = ColType.Decimal, .Precision = 19, .Scale = 4}
            Case "decimal", "numeric"
                Dim c As New Column With {.Type = ColType.Decimal}
                If args.Length > 0 AndAlso IsNumeric(args(0)) Then c.Precision = CByte(Math.Min(38, CInt(args(0))))
                If args.Length > 1 AndAlso IsNumeric(args(1)) Then c.Scale = CByte(Math.Min(c.Precision, CInt(args(1))))
                Return c
            Case "datetime", "smalldatetime", "date", "datetime2" : Return New Column With {.Type = ColType.DateTime}
        End Select
        If Schema.IsTextType(d) OrElse d = "uniqueidentifier" OrElse d = "xml" Then Return New Column With {.Type = ColType.NVarChar}
        Return Nothing
    End Function

    Private Shared ReadOnly IsoDate As New Text.RegularExpressions.Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")

    ''' <summary>Type of a column without a declared type, from its values.</summary>
    Shared Function TypeOfValues(rows As List(Of Object()), i As Integer) As Column
        Dim ints = 0, reals = 0, texts = 0, numTexts = 0, dates = 0, big = False
        For Each row In rows
            Dim v = row(i)
            If TypeOf v Is Long Then
                ints += 1 : If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then big = True
            ElseIf TypeOf v Is Double Then
                reals += 1
            ElseIf TypeOf v Is String Then
                texts += 1
                Dim l As Long
                If Long.TryParse(CStr(v), NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then numTexts += 1
                If IsoDate.IsMatch(CStr(v)) Then dates += 1
            End If
        Next
        If ints + reals > 0 AndAlso texts = numTexts Then
            If reals > 0 Then Return New Column With {.Type = ColType.Float}
            Return New Column With {.Type = If(big, ColType.BigInt, ColType.Int)}
        End If
        If texts > 0 AndAlso dates = texts AndAlso ints + reals = 0 Then Return New Column With {.Type = ColType.DateTime}
        Return New Column With {.Type = ColType.NVarChar}
    End Function

    ''' <summary>A SQLite value as the .NET value of the column type; Nothing for NULL.</summary>
    Shared Function Convert(v As Object, c As Column) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
        Dim inv = CultureInfo.InvariantCulture
        Try
            Select Case c.Type
                Case ColType.NVarChar
                    If TypeOf v Is Double Then Return CDbl(v).ToString("R", inv)
                    If TypeOf v Is Byte() Then Return Text.Encoding.UTF8.GetString(CType(v, Byte()))
                    Return System.Convert.ToString(v, inv)
                Case ColType.DateTime
                    Dim d As DateTime
                    If DateTime.TryParse(System.Convert.ToString(v, inv), inv, DateTimeStyles.None, d) Then Return d
                    Return Nothing
                Case Else
                    If TypeOf v Is String Then
                        Dim s = CStr(v).Trim()
                        If s = "" Then s = "0"
                        If c.Type = ColType.Bit AndAlso (s.Equals("true", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("false", StringComparison.OrdinalIgnoreCase)) Then Return s.Length = 4
                        v = Decimal.Parse(s, NumberStyles.Float, inv)
                    End If
                    Select Case c.Type
                        Case ColType.Bit : Return System.Convert.ToDouble(v, inv) <> 0
                        Case ColType.Float : Return System.Convert.ToDouble(v, inv)
                        Case ColType.Real : Return System.Convert.ToSingle(v, inv)
                        Case ColType.Decimal : Return Math.Round(System.Convert.ToDecimal(v, inv), c.Scale, MidpointRounding.AwayFromZero)
                        Case ColType.TinyInt : Return System.Convert.ToByte(v, inv)
                        Case ColType.SmallInt : Return System.Convert.ToInt16(v, inv)
                        Case ColType.Int : Return System.Convert.ToInt32(v, inv)
                        Case Else : Return System.Convert.ToInt64(v, inv)
                    End Select
            End Select
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            ' A value that does not convert comes back as NULL, where SQL Server raises a
            ' conversion or overflow error.
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>Makes the catalog's scalar functions callable on this connection.</summary>
    Private Sub RegisterFunctions()
        If funcVersion = Cat.Version Then Return
        funcVersion = Cat.Version
        Dim defs As New List(Of String())
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = "SELECT name, params, body, returns FROM __stub_functions"
            Using r = cmd.ExecuteReader()
                While r.Read() : defs.Add({r.GetString(0), r.GetString(1), r.GetString(2), r.GetString(3)}) : End While
            End Using
        End Using
        For Each d In defs
            Dim names = d(1).Split({","c}, StringSplitOptions.RemoveEmptyEntries), body = d(2), ret = TypeOfDecl(d(3)), fname = d(0)
            Conn.CreateFunction(Of Object)(fname, Function(args As Object()) CallFunction(names, body, ret, args))
        Next
    End Sub

    Private Function CallFunction(names As String(), body As String, ret As Column, args As Object()) As Object
        Using cmd = Conn.CreateCommand()
            cmd.CommandText = body
            For i = 0 To names.Length - 1
                cmd.Parameters.AddWithValue(names(i), If(i < args.Length AndAlso args(i) IsNot Nothing, args(i), DBNull.Value))
            Next
            Dim v = cmd.ExecuteScalar()
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If ret IsNot Nothing AndAlso ret.Type = ColType.NVarChar Then Return System.Convert.ToString(v, CultureInfo.InvariantCulture)
            Return v
        End Using
    End Function
End Class
