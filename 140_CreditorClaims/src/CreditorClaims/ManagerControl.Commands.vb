' Command handling for the debtor's property grid. DebtorsPropertyCommands holds the command
' names. The controller stores itself in a static slot when constructed, and the grid's Controller
' getter reads that slot. DoCommand first asks EnabledCommand and then sends add, edit and delete
' to private handlers; other commands go to the base class. After a dialog closes with OK, or
' after rows are deleted, it issues "Refresh" through DoCommand. Add, delete and print check
' permissions only in enterprise mode, and a failed check counts as a denial.
Imports GARTARO.Common.CS
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.UserPermission
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.IO.Documents
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports System.IO
Imports Interop.Instruction

Namespace CreditorClaims
''' <summary>
''' Имена команд имущества должника.
''' </summary>
Public NotInheritable Class DebtorsPropertyCommands
    ''' <summary>
    ''' EnabledCommand and DoCommand also accept the key aliases "BInsert", "BEnter" and "BDelete"
    ''' for these commands.
    ''' </summary>
    Public Const NewCommandName As String = "NewDeptorsProperty"
    Public Const ShowPropertiesCommandName As String = "ShowDeptorsPropertyProps"
    Public Const DeleteCommandName As String = "DeleteDeptorsProperty"
    Public Const FilterCommandName As String = "FilterDeptorsProperty"
End Class

''' <summary>
''' Действия имущества должника.
''' </summary>
Public Class DebtorsPropertyController : Inherits GridViewBase
#Region "Fields"
    ''' <summary>
    ''' Протоколирование.
    ''' </summary>
    Private Shared log As ILog = LogManager.GetLogger(GetType(DebtorsPropertyController))

    ''' <summary>
    ''' Static: one controller at a time for the whole application.
    ''' </summary>
    Private Shared currentInstance As DebtorsPropertyController = Nothing
#End Region

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        ' Each construction replaces the shared instance, so the grid always gets the newest
        ' controller.
        DebtorsPropertyControllerInstance = Me
    End Sub
    Public Shared Property DebtorsPropertyControllerInstance() As DebtorsPropertyController
        Get
            Return currentInstance
        End Get
        Set(ByVal value As DebtorsPropertyController)
            currentInstance = value
        End Set
    End Property
    Public Shared Sub CreateInstance(ByVal view As IView)
        ' The constructor already stores the object, so this assignment only sets the same
        ' reference again.
        DebtorsPropertyControllerInstance = New DebtorsPropertyController(view)
    End Sub

    Private ReadOnly Property DebtorsPropertyViewState() As DebtorsPropertyViewState
        Get
            ' Casts the state of the active content view. CType throws if that state is not a
            ' DebtorsPropertyViewState.
            Return CType(AMAState.ContentView.State, DebtorsPropertyViewState)
        End Get
    End Property

#Region "Commands"

    ''' <summary>
    ''' Доступны ли команды? Сделано для редактирования грида.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
        Dim isEnabled As Boolean
        ' Every command handled here first requires a selected procedure.
        isEnabled = AMAState.IsProcedureSelected

        Select Case commandId
            Case DebtorsPropertyCommands.DeleteCommandName, "BDelete"
                ' Delete also needs at least one selected row.
                isEnabled = isEnabled AndAlso AMAState.IsHasSelection
            Case DebtorsPropertyCommands.ShowPropertiesCommandName, "BEnter"
                ' Opening properties also requires AMAState.IsSingle.
                isEnabled = isEnabled AndAlso AMAState.IsSingle
            ' Empty case: adding needs only the selected procedure.
            Case DebtorsPropertyCommands.NewCommandName, "BInsert"
            Case "Print"
                ' Print uses the same selection rule as delete.
                isEnabled = isEnabled AndAlso AMAState.IsHasSelection
            Case Else
                ' Other commands skip the procedure check above and use the base rules instead.
                Return MyBase.EnabledCommand(commandId)
        End Select

        Return isEnabled
    End Function

    Public Overrides Function CheckedCommand(ByVal commandId As String) As Boolean
        Return MyBase.CheckedCommand(commandId)
    End Function

#Region "Command Actions"
    ''' <summary>
    ''' Обработка команды.
    ''' </summary>
    ''' <param name="commandId">Идентификатор команды.</param>
    Public Overrides Sub DoCommand(ByVal commandId As String)
        ' Disabled commands are ignored silently. "DClick" and "ServiceInstruction" fall through
        ' to the base rule in EnabledCommand.
        If Not EnabledCommand(commandId) Then
            Exit Sub
        End If
        ' Wait cursor. The Finally block restores it even when a handler throws.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case commandId
                Case "ServiceInstruction"
                    ' Passes the instruction URL to Process.Start, which opens it with the shell's
                    ' default handler.
                    Process.Start(InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.DeptorsPropertySvcInstr))
                Case DebtorsPropertyCommands.NewCommandName, "BInsert"
                    NewDeptorsProperty()

                Case DebtorsPropertyCommands.ShowPropertiesCommandName, "DClick", "BEnter"
                    ShowDeptorsPropertyProps()

                Case DebtorsPropertyCommands.DeleteCommandName, "BDelete"
                    DeleteDeptorsProperty()

                Case Else
                    MyBase.DoCommand(commandId)
            End Select
        Catch exc As Exception
            ' An exception from any handler is shown in an error box and is not rethrown.
            Alert.ShowErrorBox(exc)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

#End Region


#End Region


#Region "Toolbar"
    ''' <summary>
    ''' Доступные действия панели инструментов.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() _
            {
                Actions2.AddAction,
                Actions2.DeleteAction
            }
        End Get
    End Property
#End Region

#Region "Popup Menu"
    ''' <summary>
    ''' Доступные действия контекстного меню.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() _
            {
                Actions2.ShowPropertiesAction,
                Actions2.DeleteAction
            }
        End Get
    End Property
#End Region

#Region "Private Methods"
    Private Sub ShowPropertyForm(ByVal isNew As Boolean)
        ' Cast even for a new record. The row is used only when editing an existing one.
        Dim row As DeptorsPropertyDS.DeptorsPropertyRow = DirectCast(AMAState.CurrentRow, DeptorsPropertyDS.DeptorsPropertyRow)
        Dim id As Guid

        If isNew Then
            ' Guid.Empty tells the form to create a new record instead of loading one.
            id = Guid.Empty
        Else
            id = row.ID
        End If

        Dim frmAddDeptorsProperty As New DeptorsPropertyForm(AMAState.ManProcId, id, AMAState.MainForm)
        ' Only OK refreshes the grid. Cancel leaves the rows as they were.
        If frmAddDeptorsProperty.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            DoCommand("Refresh")
        End If

    End Sub

    ''' <summary>
    ''' Добавление имущества должника
    ''' </summary>
    Private Sub NewDeptorsProperty()
        Try
            ' Permission is checked only in enterprise mode. Otherwise the form opens directly.
            If Common.g_IsEnterprise Then
                If PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) = False Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            ' Any error during the check is logged and treated as not enough access.
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ShowPropertyForm(True)
    End Sub

    ''' <summary>
    ''' Редактирование имущества должника
    ''' </summary>
    Private Sub ShowDeptorsPropertyProps()
        ShowPropertyForm(False)
    End Sub

    ''' <summary>
    ''' Удаление записи имущества должника
    ''' </summary>
    Private Sub DeleteDeptorsProperty()
        Try
            If Common.g_IsEnterprise Then
                If PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Delete) = False Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try
        ' Nothing is deleted unless the user answers Yes.
        If Alert.YesNo(AMAState.MainForm, "Вы уверены, что хотите удалить запись?") Then

            Dim fl As Boolean = False

            ' One Delete call per selected row, by ID. For example, two selected rows give two
            ' Delete calls and one refresh. If a Delete throws, the earlier deletes stay done, no
            ' refresh happens, and DoCommand shows the error.
            For Each drv As DeptorsPropertyDS.DeptorsPropertyRow In AMAState.SelectedRows
                BO.DeptorsPropertyBO.Delete(drv.ID)
                fl = True
            Next

            ' Refreshes only if at least one row was deleted.
            If fl Then DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    '''  Печать
    ''' </summary>    
    Protected Overrides Sub DoPrint()
        Try
            If Common.g_IsEnterprise Then
                ' Printing is gated by the Create permission, the same one used for adding.
                If PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, CommonEmployer.Create) = False Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
                    Return
                End If
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try
        ' The report receives the currently selected rows.
        ReportBO.PrintDeptorsPropertyList(AMAState.SelectedRows)
    End Sub

    Public Class Actions2

        ''' <summary>
        ''' Shared action objects, reused by every controller's toolbar and context menu. Their
        ''' command names route back into DoCommand.
        ''' </summary>
        Public Shared AddAction As New OBVEVO.UIBase.ActionToolbar(DebtorsPropertyCommands.NewCommandName, "Добавить объект", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        Public Shared ShowPropertiesAction As New OBVEVO.UIBase.Action(DebtorsPropertyCommands.ShowPropertiesCommandName, "Свойства", "TOpenInfo.png")
        Public Shared DeleteAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar(DebtorsPropertyCommands.DeleteCommandName, "Удалить", "TDelete.png") With {.IsVisibleText = True}

    End Class

#End Region
End Class ' DebtorsPropertyController
End Namespace
