' Stand-in for SQL Server: runs the T-SQL of the program on SQLite. One SQLite connection holds
' the server's own master (sa password, the attached databases, certificates) as "main" and each
' attached database file as "db<database_id>"; statements run one at a time, and each session's
' transaction is a savepoint.
Imports System.Globalization
Imports Microsoft.Data.Sqlite

Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Partial Public Class Engine
    Private ReadOnly db As SqliteConnection
    Private ReadOnly gate As New Object()
    Public SaPassword As String
    ''' <summary>Where each failed statement is written with its error, when set.</summary>
    Public ErrorLog As String
    Private ReadOnly schemas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly tableCache As New Dictionary(Of String, HashSet(Of String))

    Public Sub New(masterFile As String, firstPassword As String)
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        db = New SqliteConnection("Data Source=" & masterFile)
        db.Open()
        ' getdate gives the local time as text in DateText's form, not a datetime value as SQL
        ' Server's GETDATE does.
        db.CreateFunction(Of Object)("getdate", Function() DateText(DateTime.Now), False)
        db.CreateFunction(Of Object, Object, Object)("tsql_datetime", Function(v, style) ToDateText(v, style))
        db.CreateFunction(Of Object, Object, Object)("isnull", Function(a, b) If(a Is Nothing OrElse TypeOf a Is DBNull, b, a))
        db.CreateFunction(Of Object, Object)("len", Function(v) If(v Is Nothing OrElse TypeOf v Is DBNull, v, CObj(CStr(v).TrimEnd(" "c).Length)))
        Run("CREATE TABLE IF NOT EXISTS srv_config (name TEXT PRIMARY KEY, value TEXT)")
        Run("CREATE TABLE IF NOT EXISTS srv_databases (database_id INTEGER PRIMARY KEY, name TEXT UNIQUE, physical_name TEXT, encryption_on INTEGER DEFAULT 0, encryption_certificate TEXT)")
        Run("CREATE TABLE IF NOT EXISTS srv_certificates (name TEXT PRIMARY KEY, subject TEXT)")
        Run("CREATE TABLE IF NOT EXISTS srv_master_key (password TEXT)")
        SaPassword = CStr(Scalar("SELECT value FROM srv_config WHERE name = 'sa'"))
        If SaPassword Is Nothing Then SetPassword(firstPassword)
        schemas("master") = "main"
        For Each row In Query("SELECT database_id, name, physical_name FROM srv_databases", Nothing).Rows.ToList()
            If File.Exists(FilePath(CStr(row(2)))) Then
                Run("ATTACH DATABASE @f AS db" & CLng(row(0)), New Dictionary(Of String, Object) From {{"@f", FilePath(CStr(row(2)))}})
                schemas(CStr(row(1))) = "db" & CLng(row(0))
            Else
                Run("DELETE FROM srv_databases WHERE database_id = " & CLng(row(0)))
            End If
        Next
        ' sys_databases here lists only master and the attached databases; tempdb, model and msdb,
        ' which SQL Server always lists, are absent. sys_master_files has one row per attached
        ' database, with no row for master and no log-file rows, unlike SQL Server.
        Run("CREATE TEMP VIEW sys_databases AS SELECT 'master' AS name, 1 AS database_id UNION ALL SELECT name, database_id FROM main.srv_databases")
        Run("CREATE TEMP VIEW sys_master_files AS SELECT database_id, name, physical_name FROM main.srv_databases")
    End Sub

    Public Shared Function DateText(d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToDateText(v As Object, style As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Dim s = CStr(v).Trim()
        Dim d As DateTime
        ' Only style 103 has its own formats. Any other style, or none, falls back to the ISO,
        ' yyyyMMdd and M/d/yyyy forms, unlike SQL Server, where each style number has its own
        ' format.
        Dim formats = If(style IsNot Nothing AndAlso Not TypeOf style Is DBNull AndAlso CLng(style) = 103,
            {"d/M/yyyy", "d/M/yyyy H:m:s", "d/M/yyyy H:m:s.fff", "d/M/yyyy h:m:s tt", "d/M/yyyy H:m"},
            {"yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyyMMdd", "M/d/yyyy", "M/d/yyyy H:m:s"})
        If DateTime.TryParseExact(s, formats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return DateText(d)
        Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
    End Function

    Public Shared Function FilePath(p As String) As String
        Return p.Replace("\"c, "/"c)
    End Function

    Private Sub SetPassword(p As String)
        SaPassword = p
        Run("INSERT OR REPLACE INTO srv_config VALUES ('sa', @p)", New Dictionary(Of String, Object) From {{"@p", p}})
    End Sub

    Public Function HasDatabase(name As String) As Boolean
        Return schemas.ContainsKey(name)
    End Function

    Public Function CanonicalName(name As String) As String
        Return schemas.Keys.First(Function(k) String.Equals(k, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function SchemaOf(name As String) As String
        If Not schemas.ContainsKey(name) Then Throw New SqlError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        Return schemas(name)
    End Function

    Private Function Tables(schema As String) As HashSet(Of String)
        If Not tableCache.ContainsKey(schema) Then
            Dim names = Query("SELECT name FROM " & schema & ".sqlite_master WHERE type IN ('table','view')", Nothing).Rows.Select(Function(r) CStr(r(0)))
            tableCache(schema) = New HashSet(Of String)(names, StringComparer.OrdinalIgnoreCase)
        End If
        Return tableCache(schema)
    End Function

    ' ---- sessions and transactions ----

    Public Sub BeginTransaction(session As Session)
        SyncLock gate
            ' A second BEGIN in the same session opens another savepoint with the same name.
            ' SQLite's ROLLBACK TO and RELEASE act on the most recent one, so a ROLLBACK undoes
            ' only back to the innermost BEGIN. On SQL Server, ROLLBACK undoes the whole outermost
            ' transaction.
            Run("SAVEPOINT s" & session.Id)
            session.InTransaction = True
        End SyncLock
    End Sub

    Public Sub EndTransaction(session As Session, commit As Boolean)
        SyncLock gate
            ' A COMMIT or ROLLBACK with no open transaction silently does nothing here, where SQL
            ' Server raises error 3902 or 3903.
            If Not session.InTransaction Then Return
            session.InTransaction = False
            Try
                If Not commit Then Run("ROLLBACK TO s" & session.Id)
                Run("RELEASE s" & session.Id)
            Catch ex As SqliteException
                ' Released already with an outer savepoint.
            End Try
        End SyncLock
    End Sub

    Public Sub Reset(session As Session)
        EndTransaction(session, False)
        session.Database = session.LoginDatabase
    End Sub

    Public Sub Close(session As Session)
        EndTransaction(session, False)
    End Sub

    ' ---- batches ----

    Public Function Execute(sqlText As String, ps As Dictionary(Of String, Object), session As Session) As List(Of StatementResult)
        Dim results As New List(Of StatementResult)
        SyncLock gate
            Try
                For Each n In Sql.Parse(Sql.Tokenize(sqlText))
                    If Not RunNode(n, ps, session, results) Then Exit For
                Next
            Catch ex As Exception
                results.Add(ErrorResult(ex))
            End Try
        End SyncLock
        Return results
    End Function

    Private Function ErrorResult(ex As Exception) As StatementResult
        Dim r As New StatementResult()
        If TypeOf ex Is SqlError Then
            r.ErrorNumber = CType(ex, SqlError).Number
            r.ErrorMessage = ex.Message
            Return r
        End If
        Dim m = ex.Message
        If TypeOf ex Is SqliteException Then m = Text.RegularExpressions.Regex.Replace(m, "^SQLite Error \d+: '(.*)'\.?$", "$1", Text.RegularExpressions.RegexOptions.Singleline)
        Dim name = Text.RegularExpressions.Regex.Replace(m.Substring(m.IndexOf(":"c) + 1).Trim(), "^db\d+\.|^main\.", "")
        If m.StartsWith("no such table") Then
            r.ErrorNumber = 208 : r.ErrorMessage = "Invalid object name '" & name & "'."
        ElseIf m.StartsWith("ambiguous column name") Then
            r.ErrorNumber = 209 : r.ErrorMessage = "Ambiguous column name '" & name & "'."
        ElseIf m.StartsWith("no such column") Then
            r.ErrorNumber = 207 : r.ErrorMessage = "Invalid column name '" & name & "'."
        ElseIf m.Contains("already exists") Then
            r.ErrorNumber = 2714 : r.ErrorMessage = "There is already an object named '" & m.Split(" "c)(1).Trim("["c, "]"c) & "' in the database."
        ElseIf m.StartsWith("duplicate column name") Then
            r.ErrorNumber = 2705 : r.ErrorMessage = "Column names in each table must be unique. Column name '" & name & "' is specified more than once."
        ElseIf m.StartsWith("UNIQUE constraint failed") Then
            r.ErrorNumber = 2627 : r.ErrorMessage = "Violation of UNIQUE KEY constraint. Cannot insert duplicate key (" & name & ")."
        ElseIf m.StartsWith("NOT NULL constraint failed") Then
            r.ErrorNumber = 515 : r.ErrorMessage = "Cannot insert the value NULL into column '" & name & "'; column does not allow nulls."
        Else
            r.ErrorNumber = 102 : r.ErrorMessage = m
        End If
        Return r
    End Function

    Private Function RunNode(n As Sql.Node, ps As Dictionary(Of String, Object), session As Session, results As List(Of StatementResult)) As Boolean
        If n Is Nothing Then Return True
        Try
            If n.Block IsNot Nothing Then
                For Each c In n.Block
                    If Not RunNode(c, ps, session, results) Then Return False
                Next
                Return True
            End If
            If n.Condition IsNot Nothing Then
                Dim cond = "SELECT CASE WHEN " & Translate(n.Condition, session) & " THEN 1 ELSE 0 END"
                Dim v = CLng(Query(cond, Params(n.Condition, ps)).Rows(0)(0))
                Return RunNode(If(v = 1, n.ThenNode, n.ElseNode), ps, session, results)
            End If
            results.Add(RunStatement(n.Tokens, ps, session))
            Return True
        Catch ex As Exception
            results.Add(ErrorResult(ex))
            If ErrorLog IsNot Nothing Then File.AppendAllText(ErrorLog, DateTime.Now.ToString("s") & " " & results.Last().ErrorMessage & Environment.NewLine & Sql.Join(If(n.Tokens, n.Condition)) & Environment.NewLine)
            ' As on SQL Server, a failed statement ends only itself; a missing database ends the batch.
            Return results.Last().ErrorNumber <> 911
        End Try
    End Function

    Private Shared Function Params(tokens As List(Of Token), ps As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim d As New Dictionary(Of String, Object)
        If ps Is Nothing Then Return d
        For Each t In tokens.Where(Function(x) x.Kind = TokenKind.Param)
            If ps.ContainsKey(t.Text) Then d(t.Text) = ps(t.Text)
        Next
        Return d
    End Function

    Private Function RunStatement(toks As List(Of Token), ps As Dictionary(Of String, Object), session As Session) As StatementResult
        Dim first = toks(0)
        Dim second = If(toks.Count > 1, toks(1), New Token(TokenKind.Op, ""))
        ' SET, DECLARE, PRINT and RETURN are accepted and do nothing. Variables get no values,
        ' PRINT writes nothing and RETURN does not stop the batch, unlike SQL Server.
        If first.Is("USE") Then
            SchemaOf(second.Name)
            session.Database = CanonicalName(second.Name)
        ElseIf first.Is("SET", "DECLARE", "PRINT", "RETURN") Then
        ElseIf first.Is("BEGIN") Then
            BeginTransaction(session)
        ElseIf first.Is("COMMIT", "ROLLBACK") Then
            EndTransaction(session, first.Is("COMMIT"))
        ElseIf first.Is("EXEC", "EXECUTE") OrElse (first.IsName AndAlso Not first.Is("SELECT", "INSERT", "UPDATE", "DELETE", "ALTER", "CREATE", "DROP", "TRUNCATE", "WITH")) Then
            ExecProcedure(toks.Skip(If(first.Is("EXEC", "EXECUTE"), 1, 0)).ToList(), ps, session)
        ElseIf first.Is("ALTER") AndAlso second.Is("DATABASE") Then
            AlterDatabase(toks)
        ElseIf first.Is("CREATE", "ALTER") AndAlso second.Is("PROCEDURE", "PROC") Then
            SaveProcedure(toks, session)
        ElseIf first.Is("CREATE") AndAlso second.Is("MASTER", "CERTIFICATE") OrElse (first.Is("CREATE") AndAlso second.Is("DATABASE") AndAlso toks(2).Is("ENCRYPTION")) Then
            Encryption(toks, session)
        ElseIf first.Is("CREATE", "ALTER", "DROP") AndAlso (second.Is("TABLE", "INDEX", "UNIQUE", "NONCLUSTERED", "CLUSTERED")) Then
            Ddl(toks, session)
            tableCache.Clear()
        Else
            Dim ignore = first.Is("INSERT") AndAlso IgnoresDuplicates(toks, session)
            Dim sqlText = Translate(toks, session)
            If ignore Then sqlText = "INSERT OR IGNORE" & sqlText.Substring(6)
            Dim r = Query(sqlText, Params(toks, ps))
            If first.Is("DROP") Then tableCache.Clear()
            Return r
        End If
        Return New StatementResult()
    End Function

    ' ---- procedures and server commands ----

    Private Shared Function ArgValue(arg As List(Of Token), ps As Dictionary(Of String, Object)) As Object
        If arg.Count = 0 Then Return Nothing
        Dim t = arg(arg.Count - 1)
        Select Case t.Kind
            Case TokenKind.Str : Return t.Text.Substring(1, t.Text.Length - 2).Replace("''", "'")
            Case TokenKind.Param : Return If(ps IsNot Nothing AndAlso ps.ContainsKey(t.Text), ps(t.Text), Nothing)
            Case Else : Return If(t.Is("NULL"), Nothing, t.Name)
        End Select
    End Function

    Private Sub ExecProcedure(toks As List(Of Token), ps As Dictionary(Of String, Object), session As Session)
        Dim i = 0
        Dim name = ""
        While i < toks.Count AndAlso toks(i).IsName
            name = toks(i).Name
            i += 1
            If i + 1 < toks.Count AndAlso toks(i).Text = "." Then i += 1 Else Exit While
        End While
        Dim args As New List(Of Object)
        Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each a In If(i < toks.Count, Sql.SplitCommas(toks.Skip(i).ToList()), New List(Of List(Of Token)))
            If a.Count > 2 AndAlso a(0).Kind = TokenKind.Param AndAlso a(1).Text = "=" Then
                named(a(0).Text) = ArgValue(a.Skip(2).ToList(), ps)
                args.Add(named(a(0).Text))
            Else
                args.Add(ArgValue(a, ps))
            End If
        Next
        Dim arg = Function(n As Integer) As String
                      Return If(n < args.Count AndAlso args(n) IsNot Nothing, Convert.ToString(args(n), CultureInfo.InvariantCulture), Nothing)
                  End Function
        Select Case name.ToLowerInvariant()
            Case "sp_password"
                Dim login = If(arg(2), "sa")
                If Not String.Equals(login, "sa", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(15151, "Cannot alter the login '" & login & "', because it does not exist or you do not have permission.")
                If arg(0) IsNot Nothing AndAlso arg(0) <> SaPassword Then Throw New SqlError(15211, "Old (current) password incorrect for user. The password was not changed.")
                SetPassword(arg(1))
            Case "sp_attach_db"
                Dim dbName = arg(0), path = FilePath(arg(1))
                If HasDatabase(dbName) Then Throw New SqlError(1801, "Database '" & dbName & "' already exists. Choose a different database name.")
                If Not File.Exists(path) Then Throw New SqlError(5120, "Unable to open the physical file """ & arg(1) & """. Operating system error 2: ""2(The system cannot find the file specified.)"".")
                Dim id = CLng(Scalar("SELECT max(5, ifnull(max(database_id), 0) + 1) FROM srv_databases"))
                Run("ATTACH DATABASE @f AS db" & id, New Dictionary(Of String, Object) From {{"@f", path}})
                Run("INSERT INTO srv_databases (database_id, name, physical_name) VALUES (" & id & ", @n, @p)", New Dictionary(Of String, Object) From {{"@n", dbName}, {"@p", arg(1)}})
                schemas(dbName) = "db" & id
            Case "sp_detach_db"
                Dim dbName = arg(0)
                If Not HasDatabase(dbName) OrElse dbName.ToLowerInvariant() = "master" Then Throw New SqlError(15010, "The database '" & dbName & "' does not exist. Supply a valid database name.")
                Dim schema = schemas(dbName)
                Run("DETACH DATABASE " & schema)
                Run("DELETE FROM srv_databases WHERE database_id = " & schema.Substring(2))
                schemas.Remove(dbName)
                tableCache.Remove(schema)
            Case Else
                Dim schema = SchemaOf(session.Database)
                ' A procedure that exists is only looked up. Its stored body never runs and no
                ' arguments are checked, so EXEC succeeds with no effect, unlike SQL Server.
                If Not Tables(schema).Contains("sys_procedures") OrElse Scalar("SELECT 1 FROM " & schema & ".sys_procedures WHERE lower(name) = lower(@n)", New Dictionary(Of String, Object) From {{"@n", name}}) Is Nothing Then
                    Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
                End If
        End Select
    End Sub

    Private Sub AlterDatabase(toks As List(Of Token))
        Dim name = toks(2).Name
        If Not HasDatabase(name) Then Throw New SqlError(5011, "User does not have permission to alter database '" & name & "', the database does not exist, or the database is not in a state that allows access checks.")
        If toks.Any(Function(t) t.Is("ENCRYPTION")) AndAlso toks.Last().Is("ON") Then
            If CStr(Scalar("SELECT encryption_certificate FROM srv_databases WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", CanonicalName(name)}})) Is Nothing Then
                Throw New SqlError(33103, "A database encryption key does not exist for this database.")
            End If
            Run("UPDATE srv_databases SET encryption_on = 1 WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", CanonicalName(name)}})
        End If
    End Sub

    ''' <summary>CREATE MASTER KEY, CREATE CERTIFICATE (both in master) and CREATE DATABASE
    ''' ENCRYPTION KEY ... BY SERVER CERTIFICATE n: recorded, the file is not encrypted.</summary>
    Private Sub Encryption(toks As List(Of Token), session As Session)
        Dim strings = toks.Where(Function(t) t.Kind = TokenKind.Str).Select(Function(t) t.Text.Trim("'"c)).ToList()
        If toks(1).Is("MASTER") Then
            ' There is one master key for the whole server, whatever the session's database. SQL
            ' Server creates it in the current database, so a second CREATE MASTER KEY in another
            ' database fails here with 15578.
            If Scalar("SELECT 1 FROM srv_master_key") IsNot Nothing Then Throw New SqlError(15578, "There is already a master key in the database. Please drop it before performing this statement.")
            Run("INSERT INTO srv_master_key VALUES (@p)", New Dictionary(Of String, Object) From {{"@p", strings.FirstOrDefault()}})
        ElseIf toks(1).Is("CERTIFICATE") Then
            If Scalar("SELECT 1 FROM srv_master_key") Is Nothing Then Throw New SqlError(15581, "Please create a master key in the database or open the master key in the session before performing this operation.")
            If Scalar("SELECT 1 FROM srv_certificates WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", toks(2).Name}}) IsNot Nothing Then Throw New SqlError(15232, "A certificate with name '" & toks(2).Name & "' already exists or this certificate already has been added to the database.")
            Run("INSERT INTO srv_certificates VALUES (@n, @s)", New Dictionary(Of String, Object) From {{"@n", toks(2).Name}, {"@s", strings.FirstOrDefault()}})
        Else
            Dim cert = toks.Last().Name
            If Scalar("SELECT 1 FROM srv_certificates WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", cert}}) Is Nothing Then Throw New SqlError(15151, "Cannot find the certificate '" & cert & "', because it does not exist or you do not have permission.")
            Run("UPDATE srv_databases SET encryption_certificate = @c WHERE name = @n", New Dictionary(Of String, Object) From {{"@c", cert}, {"@n", session.Database}})
        End If
    End Sub

    Private Sub SaveProcedure(toks As List(Of Token), session As Session)
        Dim schema = SchemaOf(session.Database)
        Dim name = TableName(toks, 2)
        Run("CREATE TABLE IF NOT EXISTS " & schema & ".sys_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT)")
        tableCache.Remove(schema)
        Dim exists = Scalar("SELECT 1 FROM " & schema & ".sys_procedures WHERE name = @n", New Dictionary(Of String, Object) From {{"@n", name}}) IsNot Nothing
        If toks(0).Is("ALTER") AndAlso Not exists Then Throw New SqlError(208, "Invalid object name '" & name & "'.")
        If toks(0).Is("CREATE") AndAlso exists Then Throw New SqlError(2714, "There is already an object named '" & name & "' in the database.")
        Run("INSERT OR REPLACE INTO " & schema & ".sys_procedures VALUES (@n, @d)", New Dictionary(Of String, Object) From {{"@n", name}, {"@d", Sql.Join(toks)}})
    End Sub

    ' ---- DDL ----

    Private Shared ReadOnly TypeNames As String() = {"bigint", "int", "smallint", "tinyint", "bit", "float", "real", "money", "smallmoney", "decimal", "numeric", "datetime", "smalldatetime", "date", "time", "datetime2", "nvarchar", "varchar", "nchar", "char", "ntext", "text", "image", "varbinary", "binary", "uniqueidentifier", "sysname"}

    ''' <summary>Column definitions in SQLite's words: IDENTITY makes an INTEGER row id, (max),
    ''' CLUSTERED, ON [PRIMARY] and index options go, IGNORE_DUP_KEY = ON becomes ON CONFLICT IGNORE.</summary>
    Private Shared Function Definitions(toks As List(Of Token)) As List(Of Token)
        Dim r As New List(Of Token)
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Kind = TokenKind.Quoted AndAlso TypeNames.Contains(t.Name.ToLowerInvariant()) AndAlso r.Count > 0 AndAlso r(r.Count - 1).IsName Then
                r.Add(New Token(TokenKind.Word, t.Name))
            ElseIf t.Is("IDENTITY") Then
                If r.Count > 0 Then r(r.Count - 1) = New Token(TokenKind.Word, "INTEGER")
                If i + 1 < toks.Count AndAlso toks(i + 1).Text = "(" Then i = Sql.CloseOf(toks, i + 1)
            ElseIf t.Text = "(" AndAlso i + 2 < toks.Count AndAlso toks(i + 1).Is("max") AndAlso toks(i + 2).Text = ")" Then
                i += 2
            ElseIf t.Is("CLUSTERED", "NONCLUSTERED") Then
            ElseIf t.Is("ON") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Name.ToUpperInvariant() = "PRIMARY" Then
                i += 1
            ElseIf t.Is("TEXTIMAGE_ON") Then
                i += 1
            ElseIf t.Is("WITH") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Text = "(" Then
                Dim close = Sql.CloseOf(toks, i + 1)
                Dim opts = Sql.Join(toks.GetRange(i, close - i + 1)).Replace(" ", "").ToUpperInvariant()
                If opts.Contains("IGNORE_DUP_KEY=ON") Then r.AddRange(Sql.Tokenize("ON CONFLICT IGNORE"))
                i = close
            Else
                r.Add(t)
            End If
            i += 1
        End While
        Return r
    End Function

    ''' <summary>The last part of a dotted name starting at i; i ends after it.</summary>
    Private Shared Function TableName(toks As List(Of Token), ByRef i As Integer) As String
        Dim name = ""
        While i < toks.Count AndAlso toks(i).IsName
            name = toks(i).Name
            i += 1
            If i + 1 < toks.Count AndAlso toks(i).Text = "." Then i += 1 Else Exit While
        End While
        Return name
    End Function

    Private Sub Ddl(toks As List(Of Token), session As Session)
        Dim schema = SchemaOf(session.Database)
        Dim q = Function(n As String) schema & ".[" & n.Replace("]", "]]") & "]"
        Dim i As Integer
        If toks(1).Is("TABLE") Then
            i = 2
            Dim table = TableName(toks, i)
            If toks(0).Is("CREATE") Then
                Run("CREATE TABLE " & q(table) & " " & Sql.Join(Definitions(toks.Skip(i).ToList())))
            ElseIf toks(0).Is("DROP") Then
                Run("DROP TABLE " & q(table))
            ElseIf toks(i).Is("ADD") Then
                For Each part In Sql.SplitCommas(toks.Skip(i + 1).ToList())
                    Run("ALTER TABLE " & q(table) & " ADD COLUMN " & Sql.Join(Definitions(part)))
                Next
            ElseIf toks(i).Is("DROP") AndAlso toks(i + 1).Is("CONSTRAINT") Then
                For Each part In Sql.SplitCommas(toks.Skip(i + 2).ToList())
                    ' DROP CONSTRAINT drops only an index of that name and gives no error when
                    ' there is none. SQL Server raises an error for an unknown constraint, and
                    ' here a primary key, foreign key or default declared with the table stays in
                    ' place.
                    Run("DROP INDEX IF EXISTS " & q(part(0).Name))
                Next
            ElseIf toks(i).Is("DROP") AndAlso toks(i + 1).Is("COLUMN") Then
                For Each part In Sql.SplitCommas(toks.Skip(i + 2).ToList())
                    Run("ALTER TABLE " & q(table) & " DROP COLUMN [" & part(0).Name & "]")
                Next
            End If
        ElseIf toks(0).Is("DROP") Then
            ' DROP INDEX table.index or DROP INDEX index ON table
            i = 2
            Dim names As New List(Of String)
            While i < toks.Count AndAlso (toks(i).IsName OrElse toks(i).Text = ".")
                If toks(i).IsName AndAlso Not toks(i).Is("dbo") Then names.Add(toks(i).Name)
                i += 1
            End While
            Dim index = If(i < toks.Count AndAlso toks(i).Is("ON"), names(0), names(names.Count - 1))
            If Scalar("SELECT 1 FROM " & schema & ".sqlite_master WHERE type = 'index' AND lower(name) = lower(@n)", New Dictionary(Of String, Object) From {{"@n", index}}) Is Nothing Then
                Throw New SqlError(3701, "Cannot drop the index '" & index & "', because it does not exist or you do not have permission.")
            End If
            Run("DROP INDEX " & q(index))
        Else
            ' CREATE [UNIQUE] [NONCLUSTERED] INDEX name ON table (columns) [WITH (...)]
            Dim unique = toks(1).Is("UNIQUE")
            i = toks.FindIndex(Function(t) t.Is("INDEX")) + 1
            Dim index = toks(i).Name
            i = toks.FindIndex(Function(t) t.Is("ON")) + 1
            Dim table = TableName(toks, i)
            Dim close = Sql.CloseOf(toks, i)
            Run("CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & q(index) & " ON [" & table & "] " & Sql.Join(toks.GetRange(i, close - i + 1)))
            If Sql.Join(toks.Skip(close)).Replace(" ", "").ToUpperInvariant().Contains("IGNORE_DUP_KEY=ON") Then
                ' IGNORE_DUP_KEY is recorded per table, so every later INSERT into the table
                ' becomes INSERT OR IGNORE. In SQLite that also skips rows that break any other
                ' unique, NOT NULL or CHECK constraint, whereas SQL Server ignores only duplicate
                ' keys on the index that has the option.
                Run("CREATE TABLE IF NOT EXISTS " & schema & ".sys_ignore_dup_keys (table_name TEXT PRIMARY KEY COLLATE NOCASE)")
                Run("INSERT OR IGNORE INTO " & schema & ".sys_ignore_dup_keys VALUES (@t)", New Dictionary(Of String, Object) From {{"@t", table}})
            End If
        End If
    End Sub

    Private Function IgnoresDuplicates(toks As List(Of Token), session As Session) As Boolean
        Dim i = 1
        If toks(i).Is("INTO") Then i += 1
        Dim table = TableName(toks, i)
        Dim schema = SchemaOf(session.Database)
        Return Tables(schema).Contains("sys_ignore_dup_keys") AndAlso Scalar("SELECT 1 FROM " & schema & ".sys_ignore_dup_keys WHERE table_name = @t", New Dictionary(Of String, Object) From {{"@t", table}}) IsNot Nothing
    End Function

    ' ---- running SQLite ----

    Private Sub Run(sqlText As String, Optional ps As Dictionary(Of String, Object) = Nothing)
        Query(sqlText, ps)
    End Sub

    Private Function Scalar(sqlText As String, Optional ps As Dictionary(Of String, Object) = Nothing) As Object
        Dim r = Query(sqlText, ps)
        If r.Rows.Count = 0 OrElse TypeOf r.Rows(0)(0) Is DBNull Then Return Nothing
        Return r.Rows(0)(0)
    End Function

    Private Shared Function ToSqlite(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is DateTime Then Return DateText(CDate(v))
        Return v
    End Function

    Public Function Query(sqlText As String, ps As Dictionary(Of String, Object)) As StatementResult
        Dim res As New StatementResult()
        Using cmd = db.CreateCommand()
            cmd.CommandText = sqlText
            If ps IsNot Nothing Then
                For Each kv In ps
                    cmd.Parameters.AddWithValue(kv.Key, ToSqlite(kv.Value))
                Next
            End If
            Using r = cmd.ExecuteReader()
                If r.FieldCount = 0 Then
                    res.RowCount = r.RecordsAffected
                    Return res
                End If
                res.Columns = New List(Of String)
                Dim decl As New List(Of String)
                For i = 0 To r.FieldCount - 1
                    ' A column without a name (an expression) has an empty name, as on SQL Server.
                    res.Columns.Add(If(Text.RegularExpressions.Regex.IsMatch(r.GetName(i), "^[\w@#$]{1,128}$"), r.GetName(i), ""))
                    Dim d = ""
                    Try
                        d = r.GetDataTypeName(i)
                    Catch ex As InvalidOperationException
                    End Try
                    decl.Add(d)
                Next
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    res.Rows.Add(row)
                End While
                res.RowCount = res.Rows.Count
                res.Kinds = Enumerable.Range(0, r.FieldCount).Select(Function(i) KindOf(decl(i), res.Rows, i)).ToList()
            End Using
        End Using
        Return res
    End Function

    ''' <summary>The column's type from its declared type, else from its values; values are
    ''' converted to it, and a column whose values don't fit becomes text.</summary>
    Private Shared Function KindOf(decl As String, rows As List(Of Object()), i As Integer) As ColumnKind
        Dim d = If(decl, "").ToLowerInvariant()
        Dim kind As ColumnKind
        If d.Contains("int") Then
            kind = ColumnKind.Int64
        ElseIf d.Contains("bit") Then
            kind = ColumnKind.Bit
        ElseIf d.Contains("date") OrElse d.Contains("time") Then
            kind = ColumnKind.DateTime
        ElseIf d.Contains("float") OrElse d.Contains("real") OrElse d.Contains("money") OrElse d.Contains("dec") OrElse d.Contains("num") OrElse d.Contains("double") Then
            kind = ColumnKind.Float
        ElseIf d.Contains("image") OrElse d.Contains("binary") OrElse d.Contains("blob") Then
            kind = ColumnKind.Binary
        ElseIf d.Contains("char") OrElse d.Contains("text") Then
            kind = ColumnKind.Text
        Else
            Dim vals = rows.Select(Function(r) r(i)).Where(Function(v) Not TypeOf v Is DBNull).ToList()
            If vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Long) Then
                kind = ColumnKind.Int64
            ElseIf vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then
                kind = ColumnKind.Float
            ElseIf vals.Count > 0 AndAlso vals.All(Function(v) TypeOf v Is Byte()) Then
                kind = ColumnKind.Binary
            Else
                kind = ColumnKind.Text
            End If
        End If
        Dim converted As New List(Of Object)
        For Each r In rows
            Dim v = r(i)
            If TypeOf v Is DBNull Then converted.Add(v) : Continue For
            Dim l As Long, f As Double, dt As DateTime
            Select Case kind
                Case ColumnKind.Int64, ColumnKind.Bit
                    If TypeOf v Is Long Then
                        converted.Add(v)
                    ElseIf TypeOf v Is Double AndAlso CDbl(v) = Math.Floor(CDbl(v)) Then
                        converted.Add(CLng(v))
                    ElseIf TypeOf v Is String AndAlso Long.TryParse(CStr(v), NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then
                        converted.Add(l)
                    Else
                        Return KindOf("", rows, i)
                    End If
                Case ColumnKind.Float
                    If TypeOf v Is Long OrElse TypeOf v Is Double Then
                        converted.Add(Convert.ToDouble(v))
                    ElseIf TypeOf v Is String AndAlso Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, f) Then
                        converted.Add(f)
                    Else
                        Return KindOf("text", rows, i)
                    End If
                Case ColumnKind.DateTime
                    If TypeOf v Is String AndAlso DateTime.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
                        converted.Add(dt)
                    Else
                        Return KindOf("text", rows, i)
                    End If
                Case ColumnKind.Binary
                    If Not TypeOf v Is Byte() Then Return KindOf("text", rows, i)
                    converted.Add(v)
                Case Else
                    converted.Add(If(TypeOf v Is Double, CDbl(v).ToString("R", CultureInfo.InvariantCulture), v))
            End Select
        Next
        For k = 0 To rows.Count - 1
            rows(k)(i) = converted(k)
        Next
        Return kind
    End Function
End Class
