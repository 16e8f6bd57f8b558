Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports CreditorClaims
Imports ManagerProcedureForms

''' <summary>
''' The registry sections' commands as their controllers enable them for the row the list shows, on rows
''' loaded by the sections' own loaders: the main window's view is a plain IView, the list a bare content view.
''' A controller's constructor registers it with the main window (MainController → WindowManager.SetCurrentFolder,
''' whose check loads MainForm2 and its WPF host, absent under Mono), so the controller is joined to the view
''' as AMABaseController's constructor joins it, without that step.
''' </summary>
<Collection("database")>
Public Class RegistryCommandTests
    Implements IDisposable

    Private ReadOnly _database As New SchemaDatabase()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _registryId As Guid = Guid.NewGuid()
    Private ReadOnly _claimId As Guid = Guid.NewGuid()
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

    ''' <summary>A procedure with one included claim of the queue and part; a builder debtor when asked.</summary>
    Private Sub AddClaim(queue As Integer, part As Integer, builder As Boolean)
        Dim contactId = Guid.NewGuid()
        SchemaDatabase.Execute("INSERT INTO Deptor (deptor_id, name, category) VALUES (@p0, 'ООО Ромашка', @p1)", _deptorId, If(builder, BO.DeptorBO.BuilderCategory, ""))
        SchemaDatabase.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename) VALUES (@p0, 'Иванов', 'Иван', 'Иванович')", _managerId)
        SchemaDatabase.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, procedure_id, deptor_id, procedure_start, closed) VALUES (@p0, @p1, @p2, @p3, @p4, false)",
                _manProcId, _managerId, _procedureId, _deptorId, New Date(2024, 1, 1))
        SchemaDatabase.Execute("INSERT INTO Contact (contact_id, type_id, lastname, inn) VALUES (@p0, @p1, 'ПАО Банк', '7700000001')", contactId, DBCommon.GetGuid(DBCommon.ContactType.Company))
        SchemaDatabase.Execute("INSERT INTO CreditorRegistry (registry_id, root_id, manproc_id, contact_id, name, queue, part, creditor_no, date_in) VALUES (@p0, @p0, @p1, @p2, 'ПАО Банк', @p3, @p4, 1, @p5)",
                _registryId, _manProcId, contactId, queue, part, New Date(2024, 3, 1))
        SchemaDatabase.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, contact_id, root_id, claim, claim_sum, date_in, include, status, is_archive, number_line) VALUES (@p0, @p1, @p2, @p3, @p0, 'Кредитный договор № 7', 125000, @p4, true, 0, false, 1)",
                _claimId, _registryId, _manProcId, contactId, New Date(2024, 3, 1))
    End Sub

    ''' <summary>The main window's state on the procedure and a list showing the row, under the controller.</summary>
    Private Function Open(Of T As MainController)(rows As Func(Of WorkspaceState, DataTable)) As T
        Dim main As New MainView()
        Dim workspace As New WorkspaceState(main)
        WorkspaceState.CurrentManagerId = _managerId
        workspace.DebtorID = _deptorId
        workspace.ProcedureID = _procedureId
        Dim list As New ListView()
        workspace.CurrentContent = list
        Dim controller = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
        GetType(AMABaseController).GetField("pView", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(controller, main)
        main.Controller = controller
        list.Controller = controller
        Dim row = rows(workspace).Rows.Cast(Of DataRow)().Single(Function(r) CType(r("claim_id"), Guid) = _claimId)
        Dim grid As New GridViewState(list)
        grid.CurrentRow = row
        Return controller
    End Function

    <Fact>
    Public Sub AnOrdinaryClaimsCommandsAreEnabled()
        AddClaim(3, 1, False)
        Dim controller = Open(Of ManagerProcedureForms.RegistryClaimController)(
                              Function(state)
                                  Dim ds As New CreditorRegistryDS()
                                  ClaimWorkflow.LoadCreditorClaims(state.ManProcId, ds, 3, 1)
                                  Return ds.CreditorClaim
                              End Function)
        Assert.True(controller.EnabledCommand("ClaimProps"))
        Assert.True(controller.EnabledCommand("CloneClaim"))
        Assert.True(controller.EnabledCommand("DelClaim"))
        Assert.True(controller.EnabledCommand("MoveClaimToFirstQueue"))
        Assert.True(controller.EnabledCommand("MoveClaimToOtherQueueWithReason"))
    End Sub

    <Fact>
    Public Sub AHousingClaimsMoveIsEnabled()
        AddClaim(100, 1, True)
        Dim controller = Open(Of RegistryClaimsController)(Function(state) New ClaimContentState(state.CurrentContent).DataSource)
        Assert.True(controller.EnabledCommand("MoveClaim"))
    End Sub

    <Fact>
    Public Sub ACurrentClaimMovesOnlyToAnotherQueueAndTheRegistryPrints()
        AddClaim(11, 0, False)
        Dim controller = Open(Of CreditorClaimController)(
                              Function(state)
                                  Dim ds As New CreditorRegistryDS()
                                  BO.CreditorClaimBO.GetListCurrent(state.ManProcId, ds, 0, True, True)
                                  Return ds.CreditorClaim
                              End Function)
        Assert.False(controller.EnabledCommand("MoveClaimToFirstQueue"))
        Assert.True(controller.EnabledCommand("MoveClaimToSecondQueue"))
        Assert.True(controller.EnabledCommand("PrintRegistryCurrent"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _database.Dispose()
    End Sub
End Class
