' Part of the SQL Server stand-in: runs the T-SQL that the library sends on a SQLite database.
' Only the T-SQL the library uses is translated (see README): N'' literals, getdate(), ISNULL, TOP n,
' + on strings, @@IDENTITY, DELETE without FROM, session SET options, CREATE TABLE with IDENTITY,
' CREATE PROCEDURE with OUTPUT parameters, ALTER INDEX ... REBUILD.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Enum TokenKind
    Word
    Str
    Bracket
    Number
    Var
    Space
    Punct
End Enum

Public Class Token
    Public Kind As TokenKind
    Public Text As String

    Public Sub New(ByVal k As TokenKind, ByVal t As String)
        Kind = k
        Text = t
    End Sub

    Public Function [Is](ByVal word As String) As Boolean
        Return Kind = TokenKind.Word AndAlso Text.Equals(word, StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>One database: a SQLite connection for one client session, and its session options.</summary>
Public Class Engine
    Implements IDisposable

    Private Shared ReadOnly SessionOptions As String() = {"DATEFORMAT", "FMTONLY", "NO_BROWSETABLE", "NOCOUNT", "TRANSACTION", "ANSI_NULLS", "QUOTED_IDENTIFIER", "XACT_ABORT"}
    Private Shared ReadOnly Starters As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "ALTER", "DROP", "DECLARE", "EXEC", "EXECUTE", "SET", "TRUNCATE"}
    Private Shared ReadOnly CreateLock As New Object
    Private ReadOnly db As SqliteConnection
    Private fmtOnly, browse, noCount As Boolean
    ' @@IDENTITY: the last value given to an identity column on this session, NULL until the first.
    Private lastIdentity As Object = DBNull.Value

    Public Sub New(ByVal database As String)
        Dim file As String = Path.Combine(Program.DataFolder, database & ".db")
        SyncLock CreateLock
            Dim isNew As Boolean = Not IO.File.Exists(file)
            db = New SqliteConnection("Data Source=" & file & ";Default Timeout=30")
            db.Open()
            Execute("PRAGMA journal_mode=WAL")
            If isNew Then
                Execute("CREATE TABLE __procs(name TEXT PRIMARY KEY COLLATE NOCASE, params TEXT, body TEXT)")
                If Program.SchemaFile <> "" Then RunScript(IO.File.ReadAllText(Program.SchemaFile))
            End If
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        db.Dispose()
    End Sub

    Public Sub ResetOptions()
        fmtOnly = False : browse = False : noCount = False
    End Sub

    Public Sub Execute(ByVal sql As String)
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A T-SQL script with GO between its batches; errors are printed.</summary>
    Private Sub RunScript(ByVal script As String)
        For Each part As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If part.Trim() = "" Then Continue For
            Dim w As New TdsWriter
            If Not Batch(part, w) Then Console.Error.WriteLine("schema batch failed: " & part.Trim().Split(ControlChars.Lf)(0))
        Next
    End Sub

    ''' <summary>Runs every statement of a batch, writing a result set or DONE for each; stops at the
    ''' first error, which is written as an ERROR token. Returns False after an error.</summary>
    Public Function Batch(ByVal sql As String, ByVal w As TdsWriter, Optional ByVal vars As Dictionary(Of String, Object) = Nothing, Optional ByVal inProc As Boolean = False) As Boolean
        If vars Is Nothing Then vars = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim statements As List(Of List(Of Token))
        Try
            statements = Split(Tokenize(sql))
        Catch ex As Exception
            ' Every tokenizer failure is reported as error 102, including the unclosed quotation
            ' mark, which SQL Server reports as error 105.
            w.Error(102, 15, ex.Message) : w.Done(If(inProc, &HFF, &HFD), 2, 0)
            Return False
        End Try
        For i As Integer = 0 To statements.Count - 1
            Dim more As Integer = If(i < statements.Count - 1, 1, 0)
            Try
                RunStatement(statements(i), w, vars, If(inProc, &HFF, &HFD), more)
            Catch ex As Exception
                ' Every statement error gets number 50000 when it comes from SQLite and 50001
                ' otherwise, instead of SQL Server's own numbers, such as 208 for an unknown
                ' object.
                w.Error(If(TypeOf ex Is SqliteException, 50000, 50001), 16, ex.Message)
                w.Done(If(inProc, &HFF, &HFD), 2, 0)
                ' The batch stops at the first failing statement, while SQL Server goes on to the
                ' next statement after most errors unless XACT_ABORT is on.
                Return False
            End Try
        Next
        If statements.Count = 0 Then w.Done(If(inProc, &HFF, &HFD), 0, 0)
        Return True
    End Function

    ''' <summary>A stored procedure called by name, with its OUTPUT parameters sent back.</summary>
    Public Sub CallProcedure(ByVal name As String, ByVal params As List(Of RpcParam), ByVal w As TdsWriter)
        Dim declared As String = Nothing, body As String = Nothing
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = "SELECT params, body FROM __procs WHERE name = @n"
            cmd.Parameters.AddWithValue("@n", name.Trim("["c, "]"c).Replace("dbo.", ""))
            Using r As SqliteDataReader = cmd.ExecuteReader()
                If r.Read() Then declared = r.GetString(0) : body = r.GetString(1)
            End Using
        End Using
        If body Is Nothing Then
            w.Error(2812, 16, "Could not find stored procedure '" & name & "'.")
            w.Done(&HFE, 2, 0)
            Return
        End If
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each decl As String In SplitTopLevel(declared)
            Dim m As Match = Regex.Match(decl, "^\s*(@\w+)[^=]*?(=\s*(.+?))?\s*(OUTPUT|OUT)?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Continue For
            Dim given As RpcParam = params.FirstOrDefault(Function(p) p.Name.Equals(m.Groups(1).Value, StringComparison.OrdinalIgnoreCase))
            ' A parameter that is neither passed nor given a default becomes NULL instead of
            ' raising the error that SQL Server raises, and a default is kept as text with its
            ' quotes trimmed.
            vars(m.Groups(1).Value) = If(given IsNot Nothing, given.Value, If(m.Groups(3).Success, CObj(m.Groups(3).Value.Trim("'"c)), DBNull.Value))
        Next
        Dim ok As Boolean = Batch(body, w, vars, True)
        w.ReturnStatus(If(ok, 0, -6))
        For i As Integer = 0 To params.Count - 1
            If params(i).IsOutput AndAlso vars.ContainsKey(params(i).Name) Then
                params(i).Value = vars(params(i).Name)
                w.ReturnValue(i, params(i))
            End If
        Next
        w.Done(&HFE, If(ok, 0, 2), 0)
    End Sub

    Private Sub RunStatement(ByVal st As List(Of Token), ByVal w As TdsWriter, ByVal vars As Dictionary(Of String, Object), ByVal doneToken As Integer, ByVal more As Integer)
        Dim words As List(Of Token) = st.Where(Function(t) t.Kind <> TokenKind.Space).ToList()
        Dim first As String = words(0).Text.ToUpperInvariant()
        ' Session options and variables.
        If first = "SET" AndAlso words.Count > 1 AndAlso words(1).Kind = TokenKind.Word Then
            Dim opt As String = words(1).Text.ToUpperInvariant()
            ' Only FMTONLY, NO_BROWSETABLE and NOCOUNT take effect; any other SET option, such as
            ' DATEFORMAT, XACT_ABORT or TRANSACTION ISOLATION LEVEL, is accepted and ignored.
            Dim isOn As Boolean = words.Count > 2 AndAlso words(2).Is("ON")
            If opt = "FMTONLY" Then fmtOnly = isOn
            If opt = "NO_BROWSETABLE" Then browse = isOn
            If opt = "NOCOUNT" Then noCount = isOn
            w.Done(doneToken, more, 0)
            Return
        End If
        If first = "SET" AndAlso words.Count > 2 AndAlso words(1).Kind = TokenKind.Var AndAlso words(2).Text = "=" Then
            vars(words(1).Text) = Scalar("SELECT " & Translate(st.SkipWhile(Function(t) t.Text <> "=").Skip(1).ToList()), vars)
            w.Done(doneToken, more, 0)
            Return
        End If
        If first = "DECLARE" Then
            For Each decl As String In SplitTopLevel(String.Concat(st.SkipWhile(Function(t) Not t.Is("DECLARE")).Skip(1).Select(Function(t) t.Text)))
                Dim m As Match = Regex.Match(decl, "^\s*(@\w+)[^=]*(=\s*(.+))?$", RegexOptions.Singleline)
                ' The declared type is not applied: the variable holds whatever SQLite gives for
                ' its initial value, or NULL, whereas SQL Server converts the value to the
                ' declared type.
                vars(m.Groups(1).Value) = If(m.Groups(3).Success, Scalar("SELECT " & Translate(Tokenize(m.Groups(3).Value)), vars), DBNull.Value)
            Next
            w.Done(doneToken, more, 0)
            Return
        End If
        If first = "SELECT" AndAlso words.Count > 2 AndAlso words(1).Kind = TokenKind.Var AndAlso words(2).Text = "=" Then
            Dim target As String = words(1).Text
            Dim rest As List(Of Token) = st.SkipWhile(Function(t) t.Text <> "=").Skip(1).ToList()
            ' Only the first row's value is taken, whereas SQL Server leaves the variable with the
            ' value from the last row.
            Dim value As Object = Scalar("SELECT " & Translate(rest), vars, True)
            If value IsNot Nothing Then vars(target) = value
            w.Done(doneToken, more, 0)
            Return
        End If
        If first = "CREATE" AndAlso words.Count > 1 AndAlso (words(1).Is("PROCEDURE") OrElse words(1).Is("PROC")) Then
            CreateProcedure(String.Concat(st.Select(Function(t) t.Text)))
            w.Done(doneToken, more, 0)
            Return
        End If
        Dim isDml As Boolean = first = "INSERT" OrElse first = "UPDATE" OrElse first = "DELETE"
        If fmtOnly AndAlso first <> "SELECT" Then
            w.Done(doneToken, more, 0)
            Return
        End If
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = Translate(st)
            Bind(cmd, Tokenize(cmd.CommandText), vars)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                If r.FieldCount = 0 Then
                    Dim count As Integer = Math.Max(r.RecordsAffected, 0)
                    If first = "INSERT" AndAlso count > 0 Then NoteIdentity(words(If(words(1).Is("INTO"), 2, 1)).Text.Trim("["c, "]"c))
                    w.Done(doneToken, more Or If(isDml AndAlso Not noCount, &H10, 0), If(isDml, count, 0))
                    Return
                End If
                Dim cols As List(Of ColumnInfo) = Describe(r)
                Dim rows As New List(Of Object())
                While r.Read()
                    Dim values(r.FieldCount - 1) As Object
                    r.GetValues(values)
                    rows.Add(values)
                End While
                InferExpressionTypes(cols, rows)
                w.ColMetadata(cols)
                If browse Then w.BrowseInfo(cols)
                If fmtOnly Then
                    w.Done(doneToken, more, 0)
                    Return
                End If
                For Each values As Object() In rows
                    w.Row(cols, values)
                Next
                w.Done(doneToken, more Or If(noCount, 0, &H10), rows.Count)
            End Using
        End Using
    End Sub

    ''' <summary>The first value of a query, or Nothing (with whenNoRow) or DBNull when it has no row.</summary>
    Private Function Scalar(ByVal sql As String, ByVal vars As Dictionary(Of String, Object), Optional ByVal whenNoRow As Boolean = False) As Object
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = sql
            Bind(cmd, Tokenize(sql), vars)
            Using r As SqliteDataReader = cmd.ExecuteReader()
                If r.Read() Then Return r.GetValue(0)
                Return If(whenNoRow, Nothing, CObj(DBNull.Value))
            End Using
        End Using
    End Function

    ''' <summary>After an insert into table: the new value of its identity column becomes @@IDENTITY;
    ''' a table without one leaves @@IDENTITY as it was.</summary>
    Private Sub NoteIdentity(ByVal table As String)
        Using cmd As SqliteCommand = db.CreateCommand()
            cmd.CommandText = "SELECT last_insert_rowid() FROM sqlite_master WHERE type = 'table' AND name = @t COLLATE NOCASE AND sql LIKE '%AUTOINCREMENT%'"
            cmd.Parameters.AddWithValue("@t", table)
            Dim id As Object = cmd.ExecuteScalar()
            If id IsNot Nothing Then lastIdentity = id
        End Using
    End Sub

    Private Sub Bind(ByVal cmd As SqliteCommand, ByVal st As IEnumerable(Of Token), ByVal vars As Dictionary(Of String, Object))
        For Each name As String In st.Where(Function(t) t.Kind = TokenKind.Var AndAlso Not t.Text.StartsWith("@@")).Select(Function(t) t.Text).Distinct(StringComparer.OrdinalIgnoreCase)
            If name = "@__identity" Then cmd.Parameters.AddWithValue(name, lastIdentity) : Continue For
            If Not vars.ContainsKey(name) Then Throw New InvalidOperationException("Must declare the scalar variable """ & name & """.")
            cmd.Parameters.AddWithValue(name, If(vars(name), DBNull.Value))
        Next
    End Sub

    Private Sub CreateProcedure(ByVal text As String)
        Dim m As Match = Regex.Match(text, "^\s*CREATE\s+PROC(?:EDURE)?\s+(?:dbo\.)?\[?(\w+)\]?\s*\(?(.*?)\)?\s+AS\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Throw New InvalidOperationException("Incorrect syntax in CREATE PROCEDURE.")
        Dim body As String = m.Groups(3).Value.Trim()
        Dim be As Match = Regex.Match(body, "^BEGIN\b(.*)\bEND$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If be.Success Then body = be.Groups(1).Value
        Using cmd As SqliteCommand = db.CreateCommand()
            ' INSERT OR REPLACE silently overwrites a procedure of the same name, where SQL
            ' Server's CREATE PROCEDURE fails if one already exists.
            cmd.CommandText = "INSERT OR REPLACE INTO __procs(name, params, body) VALUES (@n, @p, @b)"
            cmd.Parameters.AddWithValue("@n", m.Groups(1).Value)
            cmd.Parameters.AddWithValue("@p", m.Groups(2).Value)
            cmd.Parameters.AddWithValue("@b", body)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Column types and origins: a table column's declared type, key and identity.</summary>
    Private Function Describe(ByVal r As SqliteDataReader) As List(Of ColumnInfo)
        Dim schema As DataTable = r.GetSchemaTable()
        Dim cols As New List(Of ColumnInfo)
        For i As Integer = 0 To r.FieldCount - 1
            Dim c As New ColumnInfo With {.Name = r.GetName(i), .Kind = ColumnKind.NVarChar, .MaxChars = -1}
            Dim s As DataRow = schema.Rows(i)
            Dim table As String = If(TypeOf s("BaseTableName") Is String, CStr(s("BaseTableName")), "")
            If table <> "" Then
                Dim column As String = CStr(s("BaseColumnName"))
                Using cmd As SqliteCommand = db.CreateCommand()
                    cmd.CommandText = "SELECT type, ""notnull"", pk FROM pragma_table_info(@t) WHERE name = @c COLLATE NOCASE"
                    cmd.Parameters.AddWithValue("@t", table)
                    cmd.Parameters.AddWithValue("@c", column)
                    Using info As SqliteDataReader = cmd.ExecuteReader()
                        If info.Read() Then
                            c.BaseTable = table : c.BaseColumn = column
                            MapType(info.GetString(0), c)
                            c.Nullable = info.GetInt64(1) = 0 AndAlso info.GetInt64(2) = 0
                            c.IsKey = info.GetInt64(2) > 0
                            c.Identity = s("IsAutoIncrement") IsNot DBNull.Value AndAlso CBool(s("IsAutoIncrement"))
                            c.Updatable = Not c.Identity
                        End If
                    End Using
                End Using
            End If
            cols.Add(c)
        Next
        Return cols
    End Function

    Private Shared Sub MapType(ByVal decl As String, ByVal c As ColumnInfo)
        Dim u As String = decl.ToUpperInvariant()
        Dim size As Match = Regex.Match(u, "\(\s*(\d+)")
        If u.StartsWith("BIGINT") Then
            c.Kind = ColumnKind.BigInt
        ElseIf u.Contains("INT") Then
            c.Kind = ColumnKind.Int
        ElseIf u.StartsWith("BIT") Then
            c.Kind = ColumnKind.Bit
        ElseIf Regex.IsMatch(u, "FLOAT|REAL|DECIMAL|NUMERIC|MONEY|DOUBLE") Then
            c.Kind = ColumnKind.Float
        ElseIf u.Contains("DATE") OrElse u.Contains("TIME") Then
            c.Kind = ColumnKind.DateTime
        ElseIf u.Contains("CHAR") AndAlso size.Success AndAlso CInt(size.Groups(1).Value) <= 4000 Then
            c.Kind = ColumnKind.NVarChar : c.MaxChars = CInt(size.Groups(1).Value)
        Else
            c.Kind = ColumnKind.NVarCharMax
        End If
    End Sub

    ''' <summary>An expression column takes its type from its values.</summary>
    Private Shared Sub InferExpressionTypes(ByVal cols As List(Of ColumnInfo), ByVal rows As List(Of Object()))
        For i As Integer = 0 To cols.Count - 1
            If cols(i).MaxChars <> -1 OrElse cols(i).Kind <> ColumnKind.NVarChar Then Continue For
            Dim ix As Integer = i
            Dim sample As Object = rows.Select(Function(v) v(ix)).FirstOrDefault(Function(v) v IsNot DBNull.Value)
            cols(i).MaxChars = 4000
            If TypeOf sample Is Long Then cols(i).Kind = ColumnKind.BigInt
            If TypeOf sample Is Double Then cols(i).Kind = ColumnKind.Float
            If rows.Any(Function(v) TypeOf v(ix) Is String AndAlso CStr(v(ix)).Length > 4000) Then cols(i).Kind = ColumnKind.NVarCharMax
        Next
    End Sub

    ' ---------------------------------------------------------------- tokens and statements

    Public Shared Function Tokenize(ByVal sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim ch As Char = sql(i)
            Dim start As Integer = i
            If Char.IsWhiteSpace(ch) Then
                While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                list.Add(New Token(TokenKind.Space, " "))
            ElseIf ch = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                list.Add(New Token(TokenKind.Space, " "))
            ElseIf ch = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e As Integer = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
                list.Add(New Token(TokenKind.Space, " "))
            ElseIf ch = "'"c OrElse ((ch = "N"c OrElse ch = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If ch <> "'"c Then i += 1
                Dim s As Integer = i
                i += 1
                Do
                    If i >= sql.Length Then Throw New InvalidOperationException("Unclosed quotation mark after the character string.")
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then i += 2 Else i += 1 : Exit Do
                    Else
                        i += 1
                    End If
                Loop
                list.Add(New Token(TokenKind.Str, sql.Substring(s, i - s)))
            ElseIf ch = "["c Then
                Dim e As Integer = sql.IndexOf("]"c, i)
                i = If(e < 0, sql.Length, e + 1)
                list.Add(New Token(TokenKind.Bracket, sql.Substring(start, i - start)))
            ElseIf ch = """"c Then
                Dim e As Integer = sql.IndexOf(""""c, i + 1)
                i = If(e < 0, sql.Length, e + 1)
                list.Add(New Token(TokenKind.Bracket, sql.Substring(start, i - start)))
            ElseIf Char.IsLetter(ch) OrElse ch = "_"c OrElse ch = "#"c Then
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "$"c OrElse sql(i) = "#"c) : i += 1 : End While
                list.Add(New Token(TokenKind.Word, sql.Substring(start, i - start)))
            ElseIf ch = "@"c Then
                i += 1
                If i < sql.Length AndAlso sql(i) = "@"c Then i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c) : i += 1 : End While
                list.Add(New Token(TokenKind.Var, sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(ch) Then
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                list.Add(New Token(TokenKind.Number, sql.Substring(start, i - start)))
            Else
                i += 1
                If i < sql.Length AndAlso (ch = "<"c OrElse ch = ">"c OrElse ch = "!"c) AndAlso (sql(i) = "="c OrElse sql(i) = ">"c) Then i += 1
                list.Add(New Token(TokenKind.Punct, sql.Substring(start, i - start)))
            End If
        End While
        Return list
    End Function

    ''' <summary>Splits a batch at ";" and at the words that start a statement, outside parentheses.
    ''' SET starts one only before a session option or a variable; SELECT does not inside
    ''' INSERT ... SELECT or after UNION; CREATE PROCEDURE takes the rest of the batch.</summary>
    Public Shared Function Split(ByVal tokens As List(Of Token)) As List(Of List(Of Token))
        Dim result As New List(Of List(Of Token))
        Dim current As New List(Of Token)
        Dim depth As Integer = 0
        For i As Integer = 0 To tokens.Count - 1
            Dim t As Token = tokens(i)
            Dim words As List(Of Token) = current.Where(Function(x) x.Kind <> TokenKind.Space).ToList()
            Dim isProc As Boolean = words.Count > 1 AndAlso words(0).Is("CREATE") AndAlso (words(1).Is("PROCEDURE") OrElse words(1).Is("PROC"))
            If Not isProc Then
                If t.Text = "(" Then depth += 1
                If t.Text = ")" Then depth -= 1
                If depth = 0 AndAlso t.Text = ";" Then
                    If words.Count > 0 Then result.Add(current)
                    current = New List(Of Token)
                    Continue For
                End If
                If depth = 0 AndAlso words.Count > 0 AndAlso t.Kind = TokenKind.Word AndAlso Starters.Contains(t.Text.ToUpperInvariant()) AndAlso StartsStatement(t, words, NextWord(tokens, i)) Then
                    result.Add(current)
                    current = New List(Of Token)
                End If
            End If
            current.Add(t)
        Next
        If current.Any(Function(x) x.Kind <> TokenKind.Space) Then result.Add(current)
        Return result
    End Function

    Private Shared Function StartsStatement(ByVal t As Token, ByVal words As List(Of Token), ByVal nextWord As Token) As Boolean
        Dim prev As Token = words(words.Count - 1)
        If t.Is("SELECT") Then
            If prev.Is("UNION") OrElse prev.Is("ALL") OrElse prev.Is("EXCEPT") OrElse prev.Is("INTERSECT") Then Return False
            If words(0).Is("INSERT") AndAlso Not words.Any(Function(x) x.Is("SELECT") OrElse x.Is("VALUES")) Then Return False
        End If
        If t.Is("SET") Then
            If nextWord Is Nothing Then Return False
            If nextWord.Kind = TokenKind.Var Then Return Not words(0).Is("UPDATE") OrElse words.Any(Function(x) x.Is("SET"))
            Return SessionOptions.Contains(nextWord.Text.ToUpperInvariant())
        End If
        Return True
    End Function

    Private Shared Function NextWord(ByVal tokens As List(Of Token), ByVal i As Integer) As Token
        For j As Integer = i + 1 To tokens.Count - 1
            If tokens(j).Kind <> TokenKind.Space Then Return tokens(j)
        Next
        Return Nothing
    End Function

    Private Shared Function SplitTopLevel(ByVal text As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim depth As Integer = 0, start As Integer = 0
        For i As Integer = 0 To text.Length - 1
            If text(i) = "("c Then depth += 1
            If text(i) = ")"c Then depth -= 1
            If text(i) = ","c AndAlso depth = 0 Then parts.Add(text.Substring(start, i - start)) : start = i + 1
        Next
        If text.Substring(start).Trim() <> "" Then parts.Add(text.Substring(start))
        Return parts
    End Function

    ''' <summary>One statement's T-SQL in SQLite's dialect.</summary>
    Public Shared Function Translate(ByVal st As List(Of Token)) As String
        Dim t As New List(Of Token)(st)
        Dim words As List(Of Token) = t.Where(Function(x) x.Kind <> TokenKind.Space).ToList()
        If words.Count = 0 Then Return ""
        If words.Count >= 6 AndAlso words(0).Is("ALTER") AndAlso words(1).Is("INDEX") AndAlso words(3).Is("ON") Then
            ' Any ALTER INDEX of this shape, whatever its action, becomes REINDEX of the table,
            ' which rebuilds every index of that table, not only the one named.
            Return "REINDEX " & words(4).Text
        End If
        If words.Count > 1 AndAlso words(0).Is("CREATE") AndAlso words(1).Is("TABLE") Then
            Dim sql As String = String.Concat(t.Select(Function(x) x.Text))
            ' Only an INT IDENTITY primary key is translated, and its seed and increment are
            ' dropped, so SQLite's AUTOINCREMENT starts at 1 and steps by 1.
            sql = Regex.Replace(sql, "\bINT\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s+(NOT\s+NULL\s+)?PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\b(N?VARCHAR|N?CHAR)\s*\(\s*MAX\s*\)", "NTEXT", RegexOptions.IgnoreCase)
            ' NOCASE folds only ASCII letters, so other letters still compare case-sensitively,
            ' unlike SQL Server's case-insensitive collations.
            Return Regex.Replace(sql, "\b(N?VARCHAR|N?CHAR|N?TEXT)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase)
        End If
        ' SELECT TOP n: LIMIT n at the end of that SELECT's scope.
        Dim i As Integer = 0
        While i < t.Count
            If t(i).Is("SELECT") Then
                Dim j As Integer = i + 1
                While j < t.Count AndAlso t(j).Kind = TokenKind.Space : j += 1 : End While
                If j < t.Count AndAlso t(j).Is("TOP") Then
                    Dim k As Integer = j + 1
                    While k < t.Count AndAlso (t(k).Kind = TokenKind.Space OrElse t(k).Text = "(" OrElse t(k).Text = ")") : k += 1 : End While
                    Dim n As String = t(k).Text
                    Dim e As Integer = k + 1
                    While e < t.Count AndAlso t(e).Text = ")" : e += 1 : End While
                    t.RemoveRange(j, e - j)
                    Dim depth As Integer = 0, limitAt As Integer = t.Count
                    For p As Integer = i + 1 To t.Count - 1
                        If t(p).Text = "(" Then depth += 1
                        If t(p).Text = ")" Then depth -= 1
                        If depth < 0 Then limitAt = p : Exit For
                    Next
                    t.Insert(limitAt, New Token(TokenKind.Word, " LIMIT " & n & " "))
                End If
            End If
            i += 1
        End While
        Dim out As New StringBuilder
        For i = 0 To t.Count - 1
            Dim x As Token = t(i)
            Dim prev As Token = Nothing, nxt As Token = Nothing
            For p As Integer = i - 1 To 0 Step -1
                If t(p).Kind <> TokenKind.Space Then prev = t(p) : Exit For
            Next
            nxt = NextWord(t, i)
            If x.Is("GETDATE") AndAlso nxt IsNot Nothing AndAlso nxt.Text = "(" Then
                ' The time comes back as text to the second, without the milliseconds that SQL
                ' Server's GETDATE carries.
                out.Append("datetime('now','localtime')")
                Dim close As Integer = t.FindIndex(i + 1, Function(y) y.Text = ")")
                i = close
            ElseIf x.Is("ISNULL") Then
                out.Append("IFNULL")
            ElseIf x.Kind = TokenKind.Var AndAlso x.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then
                out.Append("@__identity")
            ElseIf x.Text = "+" AndAlso ((prev IsNot Nothing AndAlso prev.Kind = TokenKind.Str) OrElse (nxt IsNot Nothing AndAlso nxt.Kind = TokenKind.Str)) Then
                ' The plus sign becomes concatenation only next to a string literal. Between two
                ' string columns or variables it stays as it is, and SQLite adds the two as
                ' numbers where SQL Server concatenates.
                out.Append("||")
            ElseIf x.Is("DELETE") AndAlso nxt IsNot Nothing AndAlso Not nxt.Is("FROM") Then
                out.Append("DELETE FROM")
            Else
                out.Append(x.Text)
            End If
        Next
        Return out.ToString()
    End Function
End Class
