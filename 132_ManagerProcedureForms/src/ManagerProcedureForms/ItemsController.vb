' Controller for the estate items report that routes toolbar commands to handlers for the group
' and item editors, the per-item breakdown toggle, the Word export and a re-render of the view. It
' reads the procedure id through the view's ItemsState. Under the pro-plus license it loads that
' procedure's project group once in the constructor for later permission checks. The create and
' toggle handlers end by calling DoCommand with the refresh command, so each of those changes ends
' in ItemsView.RenderContent rebuilding the whole HTML.
Imports log4net

Imports OBVEVO.Common
Imports OBVEVO.UIBase

Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace ManagerProcedureForms
    Public Class ItemsController
        Inherits AMABaseController

        ''' <summary>
        ''' Stays Nothing unless g_IsProPlus was set when the controller was built; the permission
        ''' checks below read it only under the same flag.
        ''' </summary>
        Private ReadOnly mProjectGroup As GARTARO.Domain.ProjectGroup

        Private Shared _log As ILog = LogManager.GetLogger(GetType(ItemsController))

#Region "Properties"

        ''' <summary>
        ''' Direct cast of the view's state: the view must supply an ItemsState, or every handler
        ''' that reads ItemGroupId throws.
        ''' </summary>
        Public ReadOnly Property CurState() As ItemsState
            Get
                Return CType(View.State, ItemsState)
            End Get
        End Property

        Public ReadOnly Property CurView() As ItemsView
            Get
                Return CType(View, ItemsView)
            End Get
        End Property

#End Region

        Public Sub New(ByVal view As IView)
            ' MyBase.New must run first so that View is set before CurState is read on the next
            ' line.
            MyBase.New(view)
            'Если лицензия про+, то получаем ПГ для назначенной задачи
            'иначе не проверяем уровень доступа (т.к. доступ всегда ПГ)
            If Common.g_IsProPlus Then mProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(CurState.ItemGroupId, Nothing)
        End Sub

        Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
            Select Case command
                Case CommandNames4.ExpandMassaGroupsCommand
                    ' The toggle's checked state is read straight from the shared setting, so it
                    ' stays in step with _actExpand.
                    Return Settings.Instance.AIsExpandMassa
                Case Else
                    Return MyBase.CheckedCommand(command)
            End Select
        End Function

        Public Overrides Sub DoCommand(ByVal command As String)
            ' Disabled commands are ignored silently; because handlers re-enter through DoCommand
            ' to refresh, a disabled Refresh also skips the re-render.
            If Not Me.EnabledCommand(command) Then
                Exit Sub
            End If
            Try
                Select Case command
                    ' BInsert is an extra command name that also creates a group.
                    Case CommandNames4.NewGroupCommand, "BInsert"
                        AddGroup()
                    Case CommandNames4.NewItemCommand
                        AddItem()
                    Case CommandNames4.ExpandMassaGroupsCommand
                        _actExpand()
                    Case "GridReportWord"
                        ReportWordAOTZ()
                    Case CommandNames4.RefreshCommand
                        RefreshView()
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            End Try
        End Sub

        Public ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
            Get
                ' The toolbar holds the create menu, the expand toggle and the Word export, in
                ' that order.
                Return New OBVEVO.UIBase.Action() {ItemsCommandActions.NewItemsToolbar, ItemsCommandActions.ExpandMassaAction, ItemsCommandActions.ExportWordAction}
            End Get
        End Property

#Region "Command Handlers"

        ''' <summary>
        ''' If the access check itself throws, the error is logged and no group is created.
        ''' </summary>
        Protected Sub AddGroup()
            Try
                ' AndAlso skips the permission call entirely without pro-plus, so in that case
                ' mProjectGroup is never passed while it is Nothing.
                If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try

            ' The editor's result is not checked, so the view refreshes even when the user
            ' cancels.
            EstateController.ShowGroupEditor(CurState.ItemGroupId, Nothing, True, Nothing)
            DoCommand(CommandNames4.RefreshCommand)
        End Sub

        ''' <summary>
        ''' Создание нового объекта
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub AddItem()
            Try
                If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try

            ' Unlike AddGroup, this refreshes the view only when the dialog returns True.
            If (EstateController.ShowItemDialog(True, Guid.Empty, Guid.Empty, CurState.ItemGroupId, Nothing)) Then
                DoCommand(CommandNames4.RefreshCommand)
            End If
        End Sub

        Private Sub _actExpand()
            ' Flipping the shared setting changes which rows BuildAssetsReport emits, so the
            ' refresh that follows picks up the new mode.
            Settings.Instance.AIsExpandMassa = Not Settings.Instance.AIsExpandMassa
            DoCommand(CommandNames4.RefreshCommand)
        End Sub

        Private Sub ReportWordAOTZ()
            Try
                ' The export is gated by the same Create permission check that the create handlers
                ' use.
                If Common.g_IsProPlus AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try

            ' The stylesheet and the report body both come from the state, so the export shows the
            ' same rows as the view in the current expand mode.
            MenuDialogHelpers.ExportHtmlReport(CurState.GetStyleSheet(), CurState.BuildAssetsReport())
        End Sub

        Protected Sub RefreshView()
            ' Re-renders the whole report, which reloads the item list through GetReportHtml;
            ' there is no partial update.
            CurView.RenderContent()
        End Sub

#End Region

        ''' <summary>
        ''' Shared action definitions; an action does something here only if its command name
        ''' matches a Case in DoCommand or CheckedCommand, and otherwise the base controller handles
        ''' it.
        ''' </summary>
        Public Class ItemsCommandActions
            Public Shared NewGroupAction As New OBVEVO.UIBase.Action(CommandNames4.NewGroupCommand, "Новая группа", String.Empty)
            Public Shared NewItemAction As New OBVEVO.UIBase.Action(CommandNames4.NewItemCommand, "Новый объект", String.Empty)
            ''' <summary>
            ''' Menu action whose two children create a group or an item; the menu command itself
            ''' has no Case, so selecting it goes to the base DoCommand.
            ''' </summary>
            Public Shared NewItemsToolbar As New ActionToolbar(CommandNames4.NewItemsMenuCommand, "Создать", "TAddButton.png", ActionTypes.Menu, New OBVEVO.UIBase.Action() {NewGroupAction, NewItemAction}) With {.IsAdd = True, .IsVisibleText = True}
            ''' <summary>
            ''' Checked type, so its tick mark comes from CheckedCommand.
            ''' </summary>
            Public Shared ExpandMassaAction As New OBVEVO.UIBase.Action(CommandNames4.ExpandMassaGroupsCommand, "Показывать пообъектную расшифровку", "showarchive.gif", ActionTypes.Checked)
            ''' <summary>
            ''' Uses the literal GridReportWord, which DoCommand matches directly rather than
            ''' through CommandNames4.
            ''' </summary>
            Public Shared ExportWordAction As New OBVEVO.UIBase.Action("GridReportWord", "Открыть список в Word", "TExportWord.png")
            Public Shared RefreshAction As New OBVEVO.UIBase.Action(CommandNames4.RefreshCommand, "Обновить")
        End Class
    End Class
End Namespace
