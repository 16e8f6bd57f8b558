Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports CreditorClaims

''' <summary>
''' Merging selected claims of the developer's housing registry into a joint claim, as
''' RegistryClaimsController enables it. The controller is joined to the main window's view as in
''' RegistryCommandTests, without its constructor.
''' </summary>
<Collection("database")>
Public Class ClaimMergeTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)

    Private Class MainView
        Implements IView
        Public Property Controller As IController Implements IView.Controller
        Public Property State As IState Implements IView.State
    End Class

    Private Class ListView
        Inherits BaseContentView
        Public Overrides Sub LoadData()
        End Sub
        Public Overrides Sub RefreshView()
        End Sub
        Public Overrides Sub SaveSettings()
        End Sub
        Protected Overrides Sub InitView()
        End Sub
    End Class

    ''' <summary>An included housing claim of its own participant.</summary>
    Private Function AddClaim(name As String, inn As String, archived As Boolean) As Guid
        Dim contactId = Guid.NewGuid()
        Dim registryId = Guid.NewGuid()
        Dim claimId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, inn) VALUES (@p0, @p1, @p2, @p3)", contactId, DBCommon.GetGuid(DBCommon.ContactType.Company), name, inn)
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, root_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p0, @p1, @p2, @p3, 100, 1, 1, @p4)",
                registryId, _manProcId, contactId, name, New Date(2024, 3, 1))
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, claim_sum, date_in, include, status, is_archive, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, 'Договор долевого участия', 125000, @p4, true, 0, @p5, 1)",
                claimId, registryId, _manProcId, contactId, New Date(2024, 3, 1), archived)
        Return claimId
    End Function

    <Fact>
    Public Sub AnArchivedClaimInTheSelectionIsNotMerged()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, category) VALUES (@p0, 'ООО Стройка', @p1)", _deptorId, BO.DeptorBO.BuilderCategory)
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start, closed) VALUES (@p0, @p1, @p2, @p3, @p4, false)",
                _manProcId, _managerId, _procedureId, _deptorId, New Date(2024, 1, 1))
        Dim currentId = AddClaim("ПАО Банк", "7700000001", False)
        Dim archivedId = AddClaim("ООО Дом", "7700000002", True)

        Dim main As New MainView()
        Dim workspace As New WorkspaceState(main)
        WorkspaceState.CurrentManagerId = _managerId
        workspace.DebtorID = _deptorId
        workspace.ProcedureID = _procedureId
        Dim list As New ListView()
        workspace.CurrentContent = list
        Dim controller = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(RegistryClaimsController)), RegistryClaimsController)
        GetType(AMABaseController).GetField("pView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(controller, main)
        main.Controller = controller
        list.Controller = controller
        Dim ds As New CreditorRegistryDS()
        BO.CreditorClaimBO.GetListBuildings(_manProcId, ds, Nothing, True)
        Dim grid As New GridViewState(list)
        grid.CurrentRow = ds.CreditorClaim.Single(Function(r) r.claim_id = currentId)
        grid.SelectedRows.Add(grid.CurrentRow)
        grid.SelectedRows.Add(ds.CreditorClaim.Single(Function(r) r.claim_id = archivedId))

        Assert.False(controller.EnabledCommand("SetClaimGroup"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
