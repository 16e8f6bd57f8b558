Imports System.IO
Imports Npgsql
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>
''' A database of its own made from Schema/ama-pg.sql on the server named by AMA_TEST_PGHOST/PORT/USER/PASSWORD
''' (defaults localhost/5432/postgres/postgres), opened through the program's settings file under a temporary
''' APPDATA; dropped on Dispose.
''' </summary>
Public NotInheritable Class SchemaDatabase
    Implements IDisposable

    Public Shared ReadOnly Host As String = Env("AMA_TEST_PGHOST", "localhost")
    Public Shared ReadOnly Port As String = Env("AMA_TEST_PGPORT", "5432")
    Public Shared ReadOnly User As String = Env("AMA_TEST_PGUSER", "postgres")
    Public Shared ReadOnly Password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Public Shared ReadOnly Schema As String = Path.Combine(AppContext.BaseDirectory, "Schema", "ama-pg.sql")
    Public ReadOnly Name As String = "ama_test_" & Guid.NewGuid().ToString("N")
    Public ReadOnly AppData As String = Path.Combine(Path.GetTempPath(), Name)

    Private Shared Function Env(name As String, defaultValue As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Public Shared Function ConnectionString(database As String) As String
        Return New NpgsqlConnectionStringBuilder() With {.Host = Host, .Port = Integer.Parse(Port), .Username = User, .Password = Password, .Database = database, .Pooling = False}.ToString()
    End Function

    ''' <summary>Runs a statement on a connection of its own to the database, @p0, @p1 … bound to the values.</summary>
    Public Shared Sub ExecuteOn(database As String, sql As String, ParamArray values As Object())
        Using connection As New NpgsqlConnection(ConnectionString(database))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Command(sql As String, values As Object()) As IDbCommand
        Dim result = DB.g_Connection.CreateCommand()
        result.CommandText = sql
        For i = 0 To values.Length - 1
            Dim parameter = result.CreateParameter()
            parameter.ParameterName = "@p" & i
            parameter.Value = values(i)
            result.Parameters.Add(parameter)
        Next
        Return result
    End Function

    ''' <summary>Runs a statement on the program's connection, @p0, @p1 … bound to the values.</summary>
    Public Shared Sub Execute(sql As String, ParamArray values As Object())
        Using statement = Command(sql, values)
            statement.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using statement = Command(sql, values)
            Return statement.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The program's settings file under appData naming the database, read by Settings; more tags in extra.</summary>
    Public Shared Sub WriteSettings(appData As String, database As String, Optional databasePassword As String = Nothing, Optional extra As String = "")
        Dim folder = Path.Combine(appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings><DBTYPE>PG</DBTYPE><DBSERVER>" & Host & "</DBSERVER><DBPORT>" & Port &
            "</DBPORT><DBNAME>" & database & "</DBNAME><DBUSER>" & User & "</DBUSER><DBPASSWORD>" & If(databasePassword, Password) &
            "</DBPASSWORD><SSL>False</SSL>" & extra & "</settings>")
        Environment.SetEnvironmentVariable("APPDATA", appData)
        Settings.Instance.Reload()
        DB.CloseDatabaseConnection()
    End Sub

    Public Sub New(Optional extraSettings As String = "")
        ExecuteOn("postgres", "CREATE DATABASE " & Name)
        ExecuteOn(Name, File.ReadAllText(Schema))
        WriteSettings(AppData, Name, extra:=extraSettings)
        If Not DB.OpenDatabaseConnectionBySettingsConfig(False) Then Throw New InvalidOperationException("the test database did not open")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DB.CloseDatabaseConnection()
        ExecuteOn("postgres", "DROP DATABASE IF EXISTS " & Name & " WITH (FORCE)")
        Try
            Directory.Delete(AppData, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
