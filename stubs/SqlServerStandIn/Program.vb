' Stand-in for SQL Server: a small TDS server that hands every statement to PostgreSQL; not part of the product.
' Start: settings, database creation (prelude.sql, then the T-SQL scripts split on GO lines), listener.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Npgsql

Module Program
    Public PgConn As String, DbName As String

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim sf = Path.GetFullPath(If(args.Length > 0, args(0), "settings.json"))
        Dim js = JsonDocument.Parse(File.ReadAllText(sf)).RootElement, port = js.GetProperty("Port").GetInt32()
        PgConn = js.GetProperty("PostgreSQL").GetString()
        Dim cb As New NpgsqlConnectionStringBuilder(PgConn)
        DbName = cb.Database : cb.Database = "postgres"
        ' the scripts are always read, so result columns get their spelling even when nothing runs
        Dim scripts = js.GetProperty("Scripts").EnumerateArray().Select(Function(e) File.ReadAllText(e.GetString())).ToList()
        scripts.ForEach(Sub(s) TSql.Tokens(s))
        Dim created As Boolean
        Using c As New NpgsqlConnection(cb.ConnectionString)
            c.Open()
            Using q As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = @n", c)
                q.Parameters.AddWithValue("n", DbName)
                created = q.ExecuteScalar() Is Nothing
            End Using
            If created Then Run(c, "CREATE DATABASE """ & DbName & """")
        End Using
        If created Then
            Try
                Using c As New NpgsqlConnection(PgConn)
                    c.Open()
                    Run(c, File.ReadAllText(Path.Combine(Path.GetDirectoryName(sf), "prelude.sql")))
                    For Each s In scripts
                        For Each chunk In Regex.Split(s, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                            For Each st In TSql.Translate(chunk) : Run(c, st) : Next
                        Next
                    Next
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("schema scripts failed, database dropped: " & ex.Message)
                NpgsqlConnection.ClearAllPools()
                Using c As New NpgsqlConnection(cb.ConnectionString)
                    c.Open() : Run(c, "DROP DATABASE """ & DbName & """")
                End Using
                Environment.Exit(1)
            End Try
        End If
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Do
            Dim cl = l.AcceptTcpClient()
            Dim th As New Thread(Sub() Call New Session(cl).Run()) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    Sub Run(c As NpgsqlConnection, sql As String)
        Try
            Using q As New NpgsqlCommand(sql, c) : q.ExecuteNonQuery() : End Using
        Catch ex As Exception
            Throw New Exception(ex.Message & vbLf & "in: " & sql, ex)
        End Try
    End Sub
End Module
