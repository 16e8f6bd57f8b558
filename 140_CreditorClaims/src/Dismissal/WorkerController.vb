Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Domain.Workers.PacketRequest
Imports App.ContractValidation
Imports CreditorClaims
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports Action = OBVEVO.UIBase.Action

Namespace Dismissal
''' <summary>
''' Commands of the debtor's worker list: the toolbar, the grid's clicks and keys, the fired/procedure
''' filters and the two dismissal documents all arrive here as command ids.
''' </summary>
Public Class WorkerController
    Inherits AMABaseController

    ''' <summary>Set while the list form is open.</summary>
    Public Shared IsLockData As Boolean

    ''' <summary>The filter the list shows: Guid.Empty for all workers, g_fired for fired ones, else a procedure.</summary>
    Public Shared DeptorProcedure As Guid

    ''' <summary>The filter value that stands for "fired workers"; no procedure has it.</summary>
    Public Shared ReadOnly g_fired As Guid = Guid.NewGuid()

    Private Shared ReadOnly NewWorkerAction As New Action(WorkerCommands.NewWorkerKey, "Новый работник", "new.gif")
    Private Shared ReadOnly PropertiesAction As New Action(WorkerCommands.WorkerPropertiesKey, "Свойства работника", "edit.gif")
    Private Shared ReadOnly DeleteAction As New Action(WorkerCommands.DeleteWorkerKey, "Удалить работника", "del.gif")
    Private Shared ReadOnly FiredAction As New Action(WorkerCommands.FiredWorkersKey, "Уволенные", String.Empty, ActionTypes.Checked)

    Public ReadOnly ToolBarActions As Action() = {NewWorkerAction, PropertiesAction, DeleteAction, ActionCatalog.ActionDefinitions.EmptyAction, FiredAction}
    Private ReadOnly _popupActions As Action() = {NewWorkerAction, PropertiesAction, DeleteAction}

    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Sub New(ByVal view As IView, ByVal projectGroup As GARTARO.Domain.ProjectGroup)
        Me.New(view)
        _projectGroup = projectGroup
    End Sub

    Private ReadOnly Property Form As WorkerListForm
        Get
            Return CType(View, WorkerListForm)
        End Get
    End Property

    Private ReadOnly Property State As CreditorClaims.WorkerState
        Get
            Return CType(View.State, CreditorClaims.WorkerState)
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case WorkerCommands.WorkerPropertiesKey, "DClick", "BEnter"
                Return State.CurrentWorker IsNot Nothing
            Case WorkerCommands.DeleteWorkerKey, "BDelete"
                Return State.SelectedRows.Count > 0 OrElse State.CurrentWorker IsNot Nothing
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        If command = WorkerCommands.FiredWorkersKey Then Return DeptorProcedure = g_fired
        Return False
    End Function

    ''' <summary>Errors are shown in an error box and not passed on; the cursor comes back in any case.</summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then Return
        Form.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case WorkerCommands.NewWorkerKey, "BInsert"
                    If IsAllowed(AppCommands.CommonEmployer.Create) Then EditWorker(Guid.Empty)
                Case WorkerCommands.WorkerPropertiesKey, "DClick", "BEnter"
                    EditWorker(State.CurrentWorker.worker_id)
                Case WorkerCommands.DeleteWorkerKey, "BDelete"
                    If IsAllowed(AppCommands.CommonEmployer.Delete) Then DeleteWorkers()
                Case "RClick"
                    Call New PopupMenuHelper(_popupActions, Me, New IconList().GetType()).ShowPopupMenu()
                Case WorkerCommands.FiredWorkersKey
                    Form.onRefreshData(If(DeptorProcedure = g_fired, Guid.Empty, g_fired))
                Case WorkerCommands.ImportFromBufferKey
                    Form.ImportFromClipboard(My.Computer.Clipboard.GetText())
                    Form.RefreshImportPanels()
                Case WorkerCommands.ShowWorkerFiredNotificationFormKey
                    ShowPacketRequest(TypeWorkerPacketRequest.Notification)
                Case WorkerCommands.ShowWorkerDismissalOrderFormKey
                    ShowPacketRequest(TypeWorkerPacketRequest.T8)
                Case WorkerCommands.ResizeKey
                    ' The grid docks itself; nothing to lay out here.
                Case Else
                    If command.StartsWith(WorkerCommands.ProcedurePrefix) Then
                        Form.onRefreshData(New Guid(command.Substring(WorkerCommands.ProcedurePrefix.Length)))
                    Else
                        MyBase.DoCommand(command)
                    End If
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            Form.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>In the enterprise edition the employee needs the operation in the procedure's project group.</summary>
    Private Function IsAllowed(ByVal operation As String) As Boolean
        If Not Common.g_IsEnterprise OrElse PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, operation) Then Return True
        Alert.Warning(Form, PermissionChecker.NotEnoughEmplAccessLevel())
        Return False
    End Function

    ''' <summary>
    ''' Opens the worker card: a new worker for Guid.Empty, a pending clipboard import from its own
    ''' data (saving it takes it out of the pending list), else the stored worker.
    ''' </summary>
    Private Sub EditWorker(ByVal workerId As Guid)
        Dim pending = Form.PendingImports.FirstOrDefault(Function(w) w.ID = workerId AndAlso workerId <> Guid.Empty)
        Dim card = If(pending Is Nothing,
                      New WorkerPropertiesForm(workerId, State.DeptorID, False, State.ManProcID),
                      New WorkerPropertiesForm(pending, State.DeptorID, False, State.ManProcID))
        If card.ShowDialog(Form) = DialogResult.OK Then
            If pending IsNot Nothing Then Form.PendingImports.Remove(pending)
            State.CurrentWorkerID = workerId
            Form.onRefreshData(DeptorProcedure)
        End If
    End Sub

    ''' <summary>Deletes the selected workers after one confirmation; pending imports just leave the list.</summary>
    Private Sub DeleteWorkers()
        Dim rows = State.SelectedRows.OfType(Of WorkerDS.WorkerRow)().ToList()
        If rows.Count = 0 Then rows.Add(State.CurrentWorker)
        If Not Alert.YesNo(Form, "Удалить выбранных работников?") Then Return
        Dim stored As New WorkerDS
        For Each row In rows
            Dim pending = Form.PendingImports.FirstOrDefault(Function(w) w.ID = row.worker_id)
            If pending IsNot Nothing Then
                Form.PendingImports.Remove(pending)
            Else
                stored.Merge(WorkerBO.GetById(row.worker_id))
            End If
        Next
        For Each row As WorkerDS.WorkerRow In stored.Worker
            row.Delete()
        Next
        WorkerBO.Update(stored)
        Form.onRefreshData(DeptorProcedure)
    End Sub

    Private Sub ShowPacketRequest(ByVal requestType As TypeWorkerPacketRequest)
        Using requestForm As New WorkerPacketRequestForm(State.DeptorID, State.ManProcID, requestType)
            requestForm.ShowDialog(Form)
        End Using
    End Sub

    ''' <summary>Stores the clipboard imports as the debtor's workers, under the ids the list gave them.</summary>
    Public Sub SaveImportedWorkers(ByVal workers As List(Of ClipboardDebtorWorker))
        If workers.Count = 0 Then Return
        Dim ds As New WorkerDS
        For Each info In workers
            Dim row = WorkerBO.NewWorkerRow(ds)
            row.worker_id = info.ID
            DBCommon.SetDbValue(row, "lastname", info.LastName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "firstname", info.FirstName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "middlename", info.MiddleName, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "date_notification", If(info.DateNotification = Date.MinValue, String.Empty, CStr(info.DateNotification)), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "order_date", If(info.OrderDate = Date.MinValue, String.Empty, CStr(info.OrderDate)), DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(row, "fired", CStr(info.IsFired), DBCommon.DBTypeEnum.Boolean)
            DBCommon.SetDbValue(row, "position", info.Position, DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(row, "deptor_id", Util.FormatGuid(State.DeptorID), DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(row, "is_member_assembly", CStr(info.IsAssemblyMember), DBCommon.DBTypeEnum.Boolean)
            ds.Worker.AddWorkerRow(row)
        Next
        WorkerBO.Create(ds)
    End Sub

End Class
End Namespace
