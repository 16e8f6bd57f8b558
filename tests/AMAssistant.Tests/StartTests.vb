Imports System.Diagnostics
Imports System.IO
Imports Npgsql

''' <summary>
''' The program as the README starts it: "AM Assistant.exe" under Mono, with a settings.config that points at a
''' PostgreSQL database made from the schema (server from AMA_TEST_PG*).
''' </summary>
Public Class StartTests
    Implements IDisposable

    Private Shared Function Env(name As String, fallback As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Private ReadOnly _host As String = Env("AMA_TEST_PGHOST", "localhost")
    Private ReadOnly _port As String = Env("AMA_TEST_PGPORT", "5432")
    Private ReadOnly _user As String = Env("AMA_TEST_PGUSER", "postgres")
    Private ReadOnly _password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Private ReadOnly _database As String = "ama_start_" & Guid.NewGuid().ToString("N")
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-start-" & Guid.NewGuid().ToString("N"))

    Private Function Server(database As String) As String
        Return New NpgsqlConnectionStringBuilder() With {.Host = _host, .Port = Integer.Parse(_port), .Username = _user,
            .Password = _password, .Database = database, .Pooling = False}.ToString()
    End Function

    Private Sub Execute(database As String, sql As String)
        Using connection As New NpgsqlConnection(Server(database))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub New()
        Execute("postgres", "CREATE DATABASE " & _database)
        Execute(_database, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "ama-pg.sql")))
        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings>" &
            "<DBTYPE>PG</DBTYPE><DBSERVER>" & _host & "</DBSERVER><DBPORT>" & _port & "</DBPORT>" &
            "<DBNAME>" & _database & "</DBNAME><DBUSER>" & _user & "</DBUSER>" &
            "<DBPASSWORD>" & _password & "</DBPASSWORD><SSL>False</SSL></settings>")
    End Sub

    ''' <summary>
    ''' Sub Main shows the login form LoginForm3. Mono has no WPF: the start gets as far as LoginForm3, whose WPF host
    ''' (WindowsFormsIntegration's ElementHost) it cannot load, and ends naming it (README, "Not runnable here").
    ''' </summary>
    <Fact>
    Public Sub TheStartGetsToTheLoginFormOnADatabaseFromTheSchema()
        Dim exe = Path.Combine(AppContext.BaseDirectory, "AM Assistant.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = AppContext.BaseDirectory,
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("APPDATA") = _appData
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Dim output = program.StandardError.ReadToEndAsync()
            Try
                Assert.True(program.WaitForExit(60000), "the program did not end")
                Assert.Contains("ManagerProcedureForms.LoginForm3", output.Result)
                Assert.Contains("WindowsFormsIntegration", output.Result)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Execute("postgres", "DROP DATABASE IF EXISTS " & _database & " WITH (FORCE)")
        Try
            Directory.Delete(_appData, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
