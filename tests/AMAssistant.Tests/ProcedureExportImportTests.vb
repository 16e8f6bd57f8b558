Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data
Imports OBVEVO.Interop

''' <summary>
''' The procedure export ("Экспорт данных по процедуре") to an XML file and its import as a new procedure, run as
''' the export and import dialogs run them (ProcedureExport / ImportProcedure on their worker threads).
''' </summary>
<Collection("database")>
Public Class ProcedureExportImportTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "procedure-" & Guid.NewGuid().ToString("N") & ".xml")
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)
    Private ReadOnly _currentClaimId As Guid = Guid.NewGuid()
    Private ReadOnly _mainClaimId As Guid = Guid.NewGuid()

    Public Sub New()
        Dim contactId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name) VALUES (@p0, 'ООО Ромашка')", _deptorId)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start) VALUES (@p0, @p1, @p2, @p3, @p4)",
                _manProcId, _managerId, _procedureId, _deptorId, New Date(2024, 1, 1))
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, inn) VALUES (@p0, @p1, 'ПАО Банк', '7700000001')", contactId, DBCommon.GetGuid(DBCommon.ContactType.Company))
        ' A current claim (queue 11: the first queue of the current claims) and a claim of the main registry (queue 3).
        AddClaim(_currentClaimId, 11, 0, "Кредитный договор № 7", contactId)
        AddClaim(_mainClaimId, 3, 1, "Договор поставки № 12", contactId)
    End Sub

    Private Sub AddClaim(claimId As Guid, queue As Integer, part As Integer, claim As String, contactId As Guid)
        Dim registryId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, root_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p0, @p1, @p2, 'ПАО Банк', @p3, @p4, 1, @p5)",
                registryId, _manProcId, contactId, queue, part, New Date(2024, 3, 1))
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim_group_id, claim, claim_sum, date_in, claim_date, include, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, @p0, @p4, 125000, @p5, @p5, true, 1)",
                claimId, registryId, _manProcId, contactId, claim, New Date(2024, 3, 1))
    End Sub

    Private Shared Function RunToEnd(proc As ThreadProc) As State
        For i = 1 To 150
            If proc.ProcArgs.State = State.EndProcess OrElse proc.ProcArgs.State = State.ErrorProcess Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Return proc.ProcArgs.State
    End Function

    ''' <summary>As the export dialog runs it with every section ticked, the main registry when asked.</summary>
    Private Sub Export(Optional mainRegistry As Boolean = False)
        Dim setting = Controllers.ExportImportProcedureController.GetExportProcedureSetting(True, True, mainRegistry, True, True, True, True)
        Dim export As New ProcedureExport(_manProcId, _deptorId, _procedureId, _file, "6.5.0.0", setting, False)
        export.Export()
        Assert.Equal(State.EndProcess, RunToEnd(export))
    End Sub

    <Fact>
    Public Sub TheProcedureAndItsCurrentClaimsAreWrittenToTheFile()
        Export()
        Dim text = File.ReadAllText(_file)
        Assert.Contains("<manproc_id>" & _manProcId.ToString() & "</manproc_id>", text)
        Assert.Contains("<CreditorCurRegistry>", text)
        Assert.Contains("Кредитный договор № 7", text)
    End Sub

    ''' <summary>As the import dialog runs it with every section ticked: the claims of the new procedure.</summary>
    Private Function ImportFile() As CreditorRegistryDS
        Dim setting As New ImportProcedureSetting() With {.ImportContactProperties = True, .ImportNotes = True, .ImportCurrentCreditorRegistry = True,
            .ImportCreditorRegistry = True, .ImportFinanaliz = True, .ImportMassa = True, .ImportAccountTransaction = True, .ImportMail = True}
        Dim import As New ImportProcedure(_managerId, New GARTARO.Domain.User() With {.Id = Guid.NewGuid(), .ManagerId = _managerId}, _file, setting)
        import.Import()
        Assert.Equal(State.EndProcess, RunToEnd(import))

        Dim newManProcId = import.GetManProcId()
        Assert.NotEqual(_manProcId, newManProcId)
        Dim ds = BO.CreditorClaimBO.GetAllByManProcId(newManProcId, False, Nothing)
        BO.CreditorRegistryBO.GetAllByManProcId(newManProcId, ds, Nothing)
        Return ds
    End Function

    <Fact>
    Public Sub AnExportedFileIsImportedAsANewProcedureWithItsClaims()
        Export()
        Dim ds = ImportFile()
        Dim claim = Assert.Single(ds.CreditorClaim)
        Assert.Equal("Кредитный договор № 7", claim.claim)
        Assert.Equal(125000D, claim.claim_sum)
        Assert.Equal(claim.claim_id, claim.root_id)
        Dim registry = Assert.Single(ds.CreditorRegistry)
        Assert.Equal(registry.registry_id, claim.registry_id)
        Assert.Equal(registry.registry_id, registry.root_id)
    End Sub

    <Fact>
    Public Sub WithTheMainRegistryTickedEachClaimIsWrittenOnceAndImported()
        Export(True)
        Dim text = File.ReadAllText(_file)
        For Each claimId In {_currentClaimId, _mainClaimId}
            Dim element = "<claim_id>" & claimId.ToString() & "</claim_id>"
            Assert.Equal(1, (text.Length - text.Replace(element, "").Length) \ element.Length)
        Next
        Dim ds = ImportFile()
        Assert.Equal({"Договор поставки № 12", "Кредитный договор № 7"}, ds.CreditorClaim.Select(Function(c) c.claim).OrderBy(Function(c) c))
        Assert.Equal(2, ds.CreditorRegistry.Count)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_file) Then File.Delete(_file)
        _database.Dispose()
    End Sub
End Class
