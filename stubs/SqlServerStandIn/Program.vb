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

''' <summary>
''' Reads the JSON settings file (port, PostgreSQL connection string, script paths) and tokenizes
''' every script, even when none will run. On first start it creates the database through the
''' server's "postgres" database, then runs prelude.sql and each GO-separated batch as translated
''' statements; any failure drops that database and exits with code 1. It then accepts loopback TCP
''' clients forever, each served by a background thread.
''' </summary>
Module Program
    Public PgConnectionString As String, DatabaseName As String

    ''' <summary>Reads the settings, creates the database on first start, then serves TDS clients, one thread each.</summary>
    Sub Main(ByVal parArgs As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim strSettingsFile = Path.GetFullPath(If(parArgs.Length > 0, parArgs(0), "settings.json"))
        Dim objSettings = JsonDocument.Parse(File.ReadAllText(strSettingsFile)).RootElement, intPort = objSettings.GetProperty("Port").GetInt32()
        PgConnectionString = objSettings.GetProperty("PostgreSQL").GetString()
        Dim objAdminConnString As New NpgsqlConnectionStringBuilder(PgConnectionString) ' the same server's "postgres" database
        DatabaseName = objAdminConnString.Database : objAdminConnString.Database = "postgres"
        ' the scripts are always read, so result columns get their spelling even when nothing runs
        Dim colScripts = objSettings.GetProperty("Scripts").EnumerateArray().Select(Function(objPath) File.ReadAllText(objPath.GetString())).ToList()
        colScripts.ForEach(Sub(strScript) TSql.Tokenize(strScript))
        Dim bolCreated As Boolean
        Using objConn As New NpgsqlConnection(objAdminConnString.ConnectionString)
            objConn.Open()
            Using objCmd As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = @n", objConn)
                objCmd.Parameters.AddWithValue("n", DatabaseName)
                bolCreated = objCmd.ExecuteScalar() Is Nothing
            End Using
            If bolCreated Then RunStatement(objConn, "CREATE DATABASE """ & DatabaseName & """")
        End Using
        If bolCreated Then
            Try
                Using objConn As New NpgsqlConnection(PgConnectionString)
                    objConn.Open()
                    RunStatement(objConn, File.ReadAllText(Path.Combine(Path.GetDirectoryName(strSettingsFile), "prelude.sql")))
                    For Each strScript In colScripts
                        For Each strBatch In Regex.Split(strScript, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                            For Each strStatement In TSql.TranslateBatch(strBatch) : RunStatement(objConn, strStatement) : Next
                        Next
                    Next
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("schema scripts failed, database dropped: " & ex.Message)
                NpgsqlConnection.ClearAllPools()
                Using objConn As New NpgsqlConnection(objAdminConnString.ConnectionString)
                    objConn.Open() : RunStatement(objConn, "DROP DATABASE """ & DatabaseName & """")
                End Using
                Environment.Exit(1)
            End Try
        End If
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & intPort)
        Do
            Dim objClient = objListener.AcceptTcpClient()
            Dim objThread As New Thread(Sub() Call New Session(objClient).Run()) With {.IsBackground = True}
            objThread.Start()
        Loop
    End Sub

    Sub RunStatement(ByVal parConn As NpgsqlConnection, ByVal parSql As String)
        Try
            Using objCmd As New NpgsqlCommand(parSql, parConn) : objCmd.ExecuteNonQuery() : End Using
        Catch ex As Exception
            Throw New Exception(ex.Message & vbLf & "in: " & parSql, ex)
        End Try
    End Sub
End Module
