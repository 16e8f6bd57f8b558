Imports OBVEVO.Data

''' <summary>
''' The procedure export that the database maintenance runs through its bridge (MaintenanceBridge.ExportProcedure)
''' before it optimizes the database, written to a file name that already holds an older, longer file.
''' </summary>
<Collection("database")>
Public Class MaintenanceExportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "maintenance-" & Guid.NewGuid().ToString("N") & ".xml")
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _progress As Action(Of String, Integer) = Sub(message, percent)
                                                                End Sub

    Public Sub New()
        Dim managerId = Guid.NewGuid()
        Dim deptorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, New Date(2024, 1, 1))
        File.WriteAllText(_file, New String("x"c, 2000000))
    End Sub

    <Fact>
    Public Sub TheExportReplacesTheOlderFileWhole()
        Assert.True(New ManagerProcedureForms.MaintenanceBridge().ExportProcedure(_manProcId, _file, _progress))
        Dim text = File.ReadAllText(_file)
        Assert.Contains(_manProcId.ToString(), text)
        Assert.DoesNotContain("xxxx", text)
    End Sub

    <Fact>
    Public Sub TheServiceAdminExportReplacesTheOlderFileWhole()
        Assert.True(New CreditorClaims.MaintenanceBridge().ExportProcedure(_manProcId, _file, _progress))
        Dim text = File.ReadAllText(_file)
        Assert.Contains(_manProcId.ToString(), text)
        Assert.DoesNotContain("xxxx", text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
        _database.Dispose()
    End Sub
End Class
