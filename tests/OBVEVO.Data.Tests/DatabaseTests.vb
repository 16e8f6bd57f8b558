Imports System.IO
Imports Npgsql
Imports OBVEVO.Common
Imports OBVEVO.Data

''' <summary>
''' A database made from Schema/ama-pg.sql, opened through the program's settings file. The
''' server comes from AMA_TEST_PGHOST/PORT/USER/PASSWORD (defaults localhost/5432/postgres/postgres).
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    Private ReadOnly _host As String = Env("AMA_TEST_PGHOST", "localhost")
    Private ReadOnly _port As String = Env("AMA_TEST_PGPORT", "5432")
    Private ReadOnly _user As String = Env("AMA_TEST_PGUSER", "postgres")
    Private ReadOnly _password As String = Env("AMA_TEST_PGPASSWORD", "postgres")
    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-data-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _databases As New List(Of String)()

    Private Shared Function Env(name As String, defaultValue As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Private Function ServerConnectionString(database As String) As String
        Return New NpgsqlConnectionStringBuilder() With {.Host = _host, .Port = Integer.Parse(_port), .Username = _user, .Password = _password, .Database = database, .Pooling = False}.ToString()
    End Function

    ''' <summary>Creates an empty database and, when asked, runs the schema file in it.</summary>
    Private Function CreateDatabase(withSchema As Boolean) As String
        Dim name = "ama_test_" & Guid.NewGuid().ToString("N")
        Using connection As New NpgsqlConnection(ServerConnectionString("postgres"))
            connection.Open()
            Using command As New NpgsqlCommand("CREATE DATABASE " & name, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        _databases.Add(name)
        If withSchema Then Execute(name, File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Schema", "ama-pg.sql")))
        Return name
    End Function

    Private Sub Execute(database As String, sql As String)
        Using connection As New NpgsqlConnection(ServerConnectionString(database))
            connection.Open()
            Using command As New NpgsqlCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Writes the settings file the program reads and makes Settings read it.</summary>
    Private Sub WriteSettings(database As String, Optional password As String = Nothing)
        Dim folder = Path.Combine(_appData, "EvvoTo", "AMA")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "settings.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><settings>" &
            "<DBTYPE>PG</DBTYPE><DBSERVER>" & _host & "</DBSERVER><DBPORT>" & _port & "</DBPORT>" &
            "<DBNAME>" & database & "</DBNAME><DBUSER>" & _user & "</DBUSER>" &
            "<DBPASSWORD>" & If(password, _password) & "</DBPASSWORD><SSL>False</SSL></settings>")
        Environment.SetEnvironmentVariable("APPDATA", _appData)
        Settings.Instance.Reload()
        DB.CloseDatabaseConnection()
    End Sub

    <Fact>
    Public Sub DatabaseFromSchemaFileOpensThroughSettingsAndIsCurrent()
        WriteSettings(CreateDatabase(True))

        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))
        Assert.Equal(DB.DBConnectionType.PostgreSQL, DB.GetConnectionType(DB.g_Connection))
        Assert.True(DB.CheckDatabase())
        Assert.Equal(DB.StatusDB.Ok, DB.GetStatusDB())
    End Sub

    ''' <summary>The module wrappers and monitoring tabs open their own connections from g_Connection's string.</summary>
    <Fact>
    Public Sub TheOpenConnectionsStringOpensASecondConnection()
        WriteSettings(CreateDatabase(True))
        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))

        Using second As New NpgsqlConnection(DB.g_Connection.ConnectionString)
            second.Open()
            Using command As New NpgsqlCommand("SELECT Value FROM SystemTable WHERE Key = 'VERSION'", second)
                Assert.Equal(DBCommon.GetDBMasterVersion(), command.ExecuteScalar())
            End Using
        End Using
    End Sub

    <Theory>
    <InlineData("6.100.2", DB.StatusDB.UpdateNeeded)>
    <InlineData("6.200", DB.StatusDB.UpdateNeeded)>
    <InlineData("7.0", DB.StatusDB.OldVersion)>
    <InlineData("", DB.StatusDB.NewDatabase)>
    Public Sub StatusFollowsTheVersionInSystemTable(version As String, expected As DB.StatusDB)
        Dim name = CreateDatabase(True)
        Execute(name, "UPDATE SystemTable SET Value = '" & version & "' WHERE Key = 'VERSION'")
        WriteSettings(name)

        Assert.Equal(expected, DB.GetStatusDB())
        Assert.False(DB.CheckDatabase())
    End Sub

    <Fact>
    Public Sub StatusTellsWhyTheDatabaseCannotBeUsed()
        WriteSettings(CreateDatabase(False))
        Assert.Equal(DB.StatusDB.NewDatabase, DB.GetStatusDB())

        WriteSettings("ama_test_missing_" & Guid.NewGuid().ToString("N"))
        Assert.Equal(DB.StatusDB.NotExist, DB.GetStatusDB())
        Assert.False(DB.OpenDatabaseConnectionBySettingsConfig(False))

        WriteSettings(CreateDatabase(True), "wrong-" & _password)
        Assert.Equal(DB.StatusDB.WrongCredentials, DB.GetStatusDB())
    End Sub

    <Fact>
    Public Sub CustomProcedureHasTheTypeOfItsSystemParent()
        Dim name = CreateDatabase(True)
        Dim custom = Guid.NewGuid()
        Execute(name, "INSERT INTO ProcedureList (procedure_id, name, parent_id, custom) VALUES ('" & custom.ToString() & "', 'РИ (своя)', '" & DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization).ToString() & "', true)")
        WriteSettings(name)
        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))

        Assert.Equal(DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.GetProcedureType(custom))
        Assert.True(DBCommon.ProcedureForPhysical(custom))
        Assert.True(DBCommon.CheckProcedureType(custom, DBCommon.ManagerProcedureType.PropertyRealization))
        Assert.True(DBCommon.IsUserProcedureType(custom))
        Assert.False(DBCommon.IsUserProcedureType(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)))
        Assert.False(DBCommon.ProcedureForPhysical(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DB.CloseDatabaseConnection()
        NpgsqlConnection.ClearAllPools()
        For Each name In _databases
            Try
                Execute("postgres", "DROP DATABASE IF EXISTS " & name & " WITH (FORCE)")
            Catch
            End Try
        Next
        Try
            Directory.Delete(_appData, True)
        Catch
        End Try
    End Sub
End Class
