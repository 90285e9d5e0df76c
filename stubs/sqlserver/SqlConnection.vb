' Stand-in for SQL Server's SqlConnection, compiled into CloudMapping off Windows, where no SQL
' Server runs. It hands the work to SQLite (Mono.Data.Sqlite): each server (Data Source) is a
' folder under the root folder named by the environment variable SQLSERVER_STUB_ROOT (by
' default the folder "sqlserver" beside the program), and each database (Initial Catalog) is the
' file "<name>.db" in its server's folder. Logins are not checked. It understands only the SQL
' that frmCloudMapping sends, with SQL Server's meaning: the catalog views sysobjects,
' syscolumns, systypes, sysindexes, sysindexkeys and syscomments, read live from SQLite's own
' catalog; "name..table"; TOP 1 in scalar subqueries; TRUNCATE TABLE; batches of statements
' with no semicolons; CREATE, DROP PROCEDURE and sp_helptext, the text kept in sys_procedures.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Public NotInheritable Class SqlConnection
        Public Property ConnectionString As String = ""
        Friend Sqlite As SqliteConnection
        Private Catalog As String
        Private ServerFolder As String

        ' The views of one database, created in temp for each database that a connection reaches.
        ' Object ids: a table's is its root page; a primary key's, default's and procedure's are
        ' offset by 1, 2 and 3 billion.
        Private Const CatalogViews As String =
            "CREATE TABLE IF NOT EXISTS ""{0}"".sys_procedures (name TEXT COLLATE NOCASE PRIMARY KEY, text TEXT);" &
            "CREATE TEMP VIEW ""{0}_syscolumns"" AS SELECT id, tname, name," &
            " (SELECT xusertype FROM temp.systypes t WHERE t.name = base) AS xusertype," &
            " CASE WHEN base IN ('nchar', 'nvarchar') THEN 2 * n WHEN n IS NOT NULL THEN n" &
            " ELSE (SELECT length FROM temp.systypes t WHERE t.name = base) END AS length," &
            " ifnull(n, 0) AS prec, ifnull(s, 0) AS scale, colstat, cdefault, colid, pk, dflt" &
            " FROM (SELECT m.rootpage AS id, m.name AS tname, p.name COLLATE NOCASE AS name," &
            " lower(substr(trim(p.type), 1, min(instr(trim(p.type) || ' ', ' '), instr(trim(p.type) || '(', '(')) - 1)) AS base," &
            " CASE WHEN instr(p.type, '(') THEN CAST(substr(p.type, instr(p.type, '(') + 1) AS INTEGER) END AS n," &
            " CASE WHEN instr(p.type, ',') THEN CAST(substr(p.type, instr(p.type, ',') + 1) AS INTEGER) END AS s," &
            " p.type LIKE '%identity%' AS colstat," &
            " CASE WHEN p.dflt_value IS NULL THEN 0 ELSE 2000000000 + m.rootpage * 1000 + p.cid END AS cdefault," &
            " p.cid + 1 AS colid, p.pk, p.dflt_value AS dflt" &
            " FROM ""{0}"".sqlite_master m, pragma_table_info(m.name, '{0}') p" &
            " WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite\_%' ESCAPE '\' AND m.name <> 'sys_procedures');" &
            "CREATE TEMP VIEW ""{0}_sysindexes"" AS SELECT m.rootpage AS id, 1 AS indid, CASE WHEN instr(lower(m.sql), 'constraint ')" &
            " THEN substr(ltrim(substr(m.sql, instr(lower(m.sql), 'constraint ') + 11)), 1," &
            " instr(ltrim(substr(m.sql, instr(lower(m.sql), 'constraint ') + 11)) || ' ', ' ') - 1)" &
            " ELSE 'PK_' || m.name END COLLATE NOCASE AS name FROM ""{0}"".sqlite_master m" &
            " WHERE m.type = 'table' AND m.rootpage IN (SELECT id FROM ""{0}_syscolumns"" WHERE pk > 0);" &
            "CREATE TEMP VIEW ""{0}_sysindexkeys"" AS SELECT id, 1 AS indid, colid FROM ""{0}_syscolumns"" WHERE pk > 0;" &
            "CREATE TEMP VIEW ""{0}_syscomments"" AS SELECT cdefault AS id, dflt AS text FROM ""{0}_syscolumns"" WHERE cdefault <> 0;" &
            "CREATE TEMP VIEW ""{0}_sysobjects"" AS SELECT name COLLATE NOCASE AS name, rootpage AS id, 'U' COLLATE NOCASE AS xtype, 0 AS parent_obj" &
            " FROM ""{0}"".sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\' AND name <> 'sys_procedures'" &
            " UNION ALL SELECT name, 3000000000 + rowid, 'P', 0 FROM ""{0}"".sys_procedures" &
            " UNION ALL SELECT name, 1000000000 + id, 'PK', id FROM ""{0}_sysindexes""" &
            " UNION ALL SELECT 'DF_' || tname || '_' || name, cdefault, 'D', id FROM ""{0}_syscolumns"" WHERE cdefault <> 0;"

        Private Const TypesView As String =
            "CREATE TEMP VIEW systypes AS SELECT column1 AS name, column2 AS xusertype, column3 AS length FROM (VALUES" &
            " ('bigint', 127, 8), ('bit', 104, 1), ('char', 175, 1), ('date', 40, 3), ('datetime', 61, 8), ('decimal', 106, 17)," &
            " ('float', 62, 8), ('image', 34, 16), ('int', 56, 4), ('money', 60, 8), ('nchar', 239, 2), ('ntext', 99, 16)," &
            " ('numeric', 108, 17), ('nvarchar', 231, 2), ('real', 59, 4), ('smalldatetime', 58, 4), ('smallint', 52, 2)," &
            " ('text', 35, 16), ('tinyint', 48, 1), ('uniqueidentifier', 36, 16), ('varbinary', 165, 1), ('varchar', 167, 1));"

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Sqlite IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim keys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part In ConnectionString.Split(";"c)
                If part.Contains("=") Then keys(part.Split("="c)(0).Trim()) = part.Substring(part.IndexOf("="c) + 1).Trim()
            Next
            If Not keys.ContainsKey("Data Source") OrElse Not keys.ContainsKey("Initial Catalog") Then
                Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            End If
            Dim root = Environment.GetEnvironmentVariable("SQLSERVER_STUB_ROOT")
            If String.IsNullOrEmpty(root) Then root = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sqlserver")
            ServerFolder = Path.Combine(root, keys("Data Source"))
            Catalog = keys("Initial Catalog")
            Dim connection As New SqliteConnection("Data Source=" & DatabaseFile(Catalog) & ";Default Timeout=30")
            connection.Open()
            Sqlite = connection
            Run(TypesView & String.Format(CatalogViews, "main"))
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Private Function DatabaseFile(ByVal name As String) As String
            Dim file = Path.Combine(ServerFolder, name & ".db")
            If Not IO.File.Exists(file) Then Throw New Exception("Cannot open database """ & name & """ requested by the login. The login failed.")
            Return file
        End Function

        Private Sub Run(ByVal sql As String, ParamArray values() As Object)
            Using command As New SqliteCommand(sql, Sqlite)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>The schema under which this connection reaches a database, attached on first use.</summary>
        Private Function Schema(ByVal database As String) As String
            If String.Equals(database, Catalog, StringComparison.OrdinalIgnoreCase) Then Return "main"
            Using command As New SqliteCommand("SELECT count(*) FROM pragma_database_list WHERE name = @p0 COLLATE NOCASE", Sqlite)
                command.Parameters.AddWithValue("@p0", database)
                If CLng(command.ExecuteScalar()) = 0 Then
                    Run("ATTACH DATABASE @p0 AS """ & database & """", DatabaseFile(database))
                    Run(String.Format(CatalogViews, database))
                End If
            End Using
            Return database
        End Function

        ''' <summary>
        ''' Points command at this connection and turns the SQL Server text into SQLite's. Only text
        ''' outside string literals is rewritten.
        ''' </summary>
        Friend Sub Prepare(ByVal command As SqliteCommand, ByVal sql As String)
            If Sqlite Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery requires an open and available Connection. The connection's current state is closed.")
            command.Connection = Sqlite
            Dim procedure = Regex.Match(sql, "^\s*(create|drop)\s+proc(?:edure)?\s+(?:\[?\w+\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase)
            Dim helptext = Regex.Match(sql, "^\s*sp_helptext\s+'?(\w+)'?\s*$", RegexOptions.IgnoreCase)
            If procedure.Success Then
                command.Parameters.AddWithValue("@procedure_name", procedure.Groups(2).Value)
                command.Parameters.AddWithValue("@procedure_text", sql)
                command.CommandText = If(procedure.Groups(1).Value.ToLower() = "create",
                    "INSERT INTO sys_procedures (name, text) VALUES (@procedure_name, @procedure_text)",
                    "DELETE FROM sys_procedures WHERE name = @procedure_name")
                Return
            ElseIf helptext.Success Then
                command.Parameters.AddWithValue("@procedure_name", helptext.Groups(1).Value)
                command.CommandText = "SELECT text AS Text FROM sys_procedures WHERE name = @procedure_name"
                Return
            End If
            Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
            Dim depth = 0
            For i = 0 To parts.Length - 1 Step 2
                Dim code = Regex.Replace(parts(i), "\btruncate\s+table\b", "DELETE FROM", RegexOptions.IgnoreCase)
                ' SQLite gives a scalar subquery's first row, as TOP 1 does.
                code = Regex.Replace(code, "\bselect\s+top\s+1\b", "SELECT", RegexOptions.IgnoreCase)
                code = Regex.Replace(code, "(?:\b(\w+)\.\.)?\b(sysobjects|syscolumns|sysindexes|sysindexkeys|syscomments|systypes)\b",
                    Function(m) If(m.Groups(2).Value.ToLower() = "systypes", "temp.systypes",
                        "temp.""" & If(m.Groups(1).Success, Schema(m.Groups(1).Value), "main") & "_" & m.Groups(2).Value.ToLower() & """"),
                    RegexOptions.IgnoreCase)
                code = Regex.Replace(code, "\b(\w+)\.\.", Function(m) """" & Schema(m.Groups(1).Value) & """.")
                ' A batch runs its statements one after another: each that starts outside brackets
                ' ends the one before.
                parts(i) = Regex.Replace(code, "[()]|\b(insert|delete|update|drop|create)\b",
                    Function(m)
                        If m.Value = "(" Then depth += 1
                        If m.Value = ")" Then depth -= 1
                        Return If(depth = 0 AndAlso m.Groups(1).Success, ";" & m.Value, m.Value)
                    End Function, RegexOptions.IgnoreCase)
            Next
            command.CommandText = String.Concat(parts).TrimStart(" "c, ";"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab)
        End Sub
    End Class

    ''' <summary>Named in SqlCommand's signatures only; nothing begins a transaction.</summary>
    Public NotInheritable Class SqlTransaction
        Private Sub New()
        End Sub
    End Class
End Namespace
