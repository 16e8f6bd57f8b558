Imports System.IO
Imports Npgsql
Imports OBVEVO.Data

''' <summary>Databases with and without the schema, opened through the program's settings file.</summary>
Public Class DatabaseTests
    Implements IDisposable

    Private ReadOnly _appData As String = Path.Combine(Path.GetTempPath(), "ama-data-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _databases As New List(Of String)()

    ''' <summary>Creates an empty database and, when asked, runs the schema file in it.</summary>
    Private Function CreateDatabase(withSchema As Boolean) As String
        Dim name = "ama_test_" & Guid.NewGuid().ToString("N")
        SchemaDatabase.ExecuteOn("postgres", "CREATE DATABASE " & name)
        _databases.Add(name)
        If withSchema Then SchemaDatabase.ExecuteOn(name, File.ReadAllText(SchemaDatabase.Schema))
        Return name
    End Function

    <Fact>
    Public Sub DatabaseFromSchemaFileOpensThroughSettingsAndIsCurrent()
        SchemaDatabase.WriteSettings(_appData, CreateDatabase(True))

        Assert.True(DB.OpenDatabaseConnectionBySettingsConfig(False))
        Assert.Equal(DB.DBConnectionType.PostgreSQL, DB.GetConnectionType(DB.g_Connection))
        Assert.True(DB.CheckDatabase())
        Assert.Equal(DB.StatusDB.Ok, DB.GetStatusDB())
    End Sub

    ''' <summary>The module wrappers and monitoring tabs open their own connections from g_Connection's string.</summary>
    <Fact>
    Public Sub TheOpenConnectionsStringOpensASecondConnection()
        SchemaDatabase.WriteSettings(_appData, CreateDatabase(True))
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
        SchemaDatabase.ExecuteOn(name, "UPDATE SystemTable SET Value = @p0 WHERE Key = 'VERSION'", version)
        SchemaDatabase.WriteSettings(_appData, name)

        Assert.Equal(expected, DB.GetStatusDB())
        Assert.False(DB.CheckDatabase())
    End Sub

    <Fact>
    Public Sub StatusTellsWhyTheDatabaseCannotBeUsed()
        SchemaDatabase.WriteSettings(_appData, CreateDatabase(False))
        Assert.Equal(DB.StatusDB.NewDatabase, DB.GetStatusDB())

        SchemaDatabase.WriteSettings(_appData, "ama_test_missing_" & Guid.NewGuid().ToString("N"))
        Assert.Equal(DB.StatusDB.NotExist, DB.GetStatusDB())
        Assert.False(DB.OpenDatabaseConnectionBySettingsConfig(False))

        SchemaDatabase.WriteSettings(_appData, CreateDatabase(True), "wrong-" & SchemaDatabase.Password)
        Assert.Equal(DB.StatusDB.WrongCredentials, DB.GetStatusDB())
    End Sub

    <Fact>
    Public Sub CustomProcedureHasTheTypeOfItsSystemParent()
        Dim name = CreateDatabase(True)
        Dim custom = Guid.NewGuid()
        SchemaDatabase.ExecuteOn(name, "INSERT INTO ProcedureList (procedure_id, name, parent_id, custom) VALUES (@p0, 'РИ (своя)', @p1, true)",
                                 custom, DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
        SchemaDatabase.WriteSettings(_appData, name)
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
                SchemaDatabase.ExecuteOn("postgres", "DROP DATABASE IF EXISTS " & name & " WITH (FORCE)")
            Catch
            End Try
        Next
        Try
            Directory.Delete(_appData, True)
        Catch
        End Try
    End Sub
End Class
