Imports Npgsql
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>
''' A database of its own made from Schema/ama-pg.sql and opened through the program's settings file,
''' dropped on Dispose. The server comes from AMA_TEST_PGHOST/PORT/USER/PASSWORD.
''' </summary>
Public NotInheritable Class InteropDatabase
    Implements IDisposable

    Private Shared ReadOnly Host As String = Env("AMA_TEST_PGHOST", "localhost")
    Private Shared ReadOnly Port As String = Env("AMA_TEST_PGPORT", "5432")
    Private Shared ReadOnly User As String = Env("AMA_TEST_PGUSER", "postgres")
    Private Shared ReadOnly Password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Private ReadOnly _database As String = "ama_interop_" & Guid.NewGuid().ToString("N")
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-interop-tests-" & Guid.NewGuid().ToString("N"))

    Private Shared Function Env(name As String, defaultValue As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Private Shared Sub Execute(database As String, sql As String)
        Dim builder As New NpgsqlConnectionStringBuilder() With {.Host = Host, .Port = Integer.Parse(Port), .Username = User, .Password = Password, .Database = database, .Pooling = False}
        Using connection As New NpgsqlConnection(builder.ToString())
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Sub New()
        Execute("postgres", "CREATE DATABASE " & _database)
        Execute(_database, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema", "ama-pg.sql")))
        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>PG</DBTYPE><DBSERVER>" & Host & "</DBSERVER><DBPORT>" & Port &
            "</DBPORT><DBNAME>" & _database & "</DBNAME><DBUSER>" & User & "</DBUSER><DBPASSWORD>" & Password & "</DBPASSWORD><SSL>False</SSL></settings>")
        Environment.SetEnvironmentVariable("APPDATA", _appData)
        Settings.Instance.Reload()
        DB.CloseDatabaseConnection()
        If Not DB.OpenDatabaseConnectionBySettingsConfig(False) Then Throw New InvalidOperationException("the test database did not open")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DB.CloseDatabaseConnection()
        Execute("postgres", "DROP DATABASE IF EXISTS " & _database & " WITH (FORCE)")
    End Sub
End Class
