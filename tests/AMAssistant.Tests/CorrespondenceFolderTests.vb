Imports OBVEVO.Data

''' <summary>
''' A letter's folder in the procedure's correspondence folder of the file storage (140 CorrespondenceFolders, which
''' the letter dialogs call to keep a letter's files), over a database made from the schema and a file storage of its own.
''' </summary>
<Collection("database")>
Public Class CorrespondenceFolderTests
    Implements IDisposable

    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "fm_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _database As New SchemaDatabase("<FMPATH>" & _root & "</FMPATH>")
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New()
        Dim managerId = Guid.NewGuid()
        Dim deptorId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), deptorId, New Date(2024, 1, 1))
    End Sub

    <Fact>
    Public Sub TheFirstOutgoingLettersFolderIsCreated()
        Dim mailId = Guid.NewGuid()
        Dim folder = App.Interop.CorrespondenceFolders.GetOrCreateCaseFolder(_manProcId, mailId, DBCommon.MailTypeEnum.MailOut, True)
        Assert.True(Directory.Exists(folder))
        Assert.Equal(mailId.ToString(), Path.GetFileName(folder))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
        If Directory.Exists(_root) Then Directory.Delete(_root, True)
    End Sub
End Class
