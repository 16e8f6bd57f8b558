' Drives the creditor-claims assets page by turning toolbar and menu command ids into actions on
' an AssetsView and its AssetsState. DoCommand is the single entry point. It checks the base
' EnabledCommand, routes to a handler and shows any exception in an error box. In enterprise mode
' the create and export handlers first ask the permission checker about the project group resolved
' in the constructor. After a change, each handler re-enters DoCommand with the refresh command,
' which rewrites the browser page from freshly built state HTML.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class AssetsController
    Inherits AMABaseController

    ''' <summary>
    ''' Shared by every instance; it only records exceptions thrown while checking permissions.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(AssetsController))

    Public Overloads ReadOnly Property CurState() As AssetsState
        Get
            ' A view whose State is not an AssetsState makes this cast throw InvalidCastException.
            Return CType(Me.View.State, AssetsState)
        End Get
    End Property
    'TFS 5178
    Public Overloads ReadOnly Property CurView() As AssetsView
        Get
            Return CType(Me.View, AssetsView)
        End Get
    End Property
    ''' <summary>
    ''' Resolved once in the constructor and left Nothing outside enterprise mode. Every use sits
    ''' behind `g_IsEnterprise AndAlso`, so the short-circuit keeps Nothing from reaching the
    ''' permission checker.
    ''' </summary>
    Private ReadOnly ProjectGroupByManProcId As GARTARO.Domain.ProjectGroup

    Public Sub New(ByVal liViewId As IView)
        MyBase.New(liViewId)

        ' Reading CurState here pulls the state from the view. AssetsView builds that state lazily
        ' from the id it stored in its own constructor, so the id must be set before the
        ' controller is created.
        If Common.g_IsEnterprise Then ProjectGroupByManProcId = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(CurState.ProjectGroupId)
    End Sub

    Public Overrides Function CheckedCommand(ByVal ItemId As String) As Boolean
        Select Case ItemId
            Case MenuCommands.ExpandMassaGroupsCommand
                ' The check mark mirrors the shared setting that MassaGroupsVisible flips, so the
                ' toolbar tick and the rendered table stay in step.
                Return Settings.Instance.AIsExpandMassa

            Case Else
                Return MyBase.CheckedCommand(ItemId)
        End Select
    End Function

    Public Overrides Sub DoCommand(ByVal ItemId As String)

        ' A command the base reports as disabled is ignored without notice. Exceptions from any
        ' handler stop here and are shown to the user.
        If EnabledCommand(ItemId) Then
            Try
                Select Case ItemId
                    ' The "BInsert" id leads to the same group creation as the menu command.
                    Case MenuCommands.NewGroupCommand, "BInsert"
                        CreateGroup()

                    Case MenuCommands.NewItemCommand
                        CreateItem()

                    Case MenuCommands.ExpandMassaGroupsCommand
                        MassaGroupsVisible()


                    Case "GridReportWord"
                        GridReportToWord()

                    Case MenuCommands.RefreshCommand
                        RefreshView()

                    Case Else
                        MyBase.DoCommand(ItemId)

                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End If
    End Sub

    Public ReadOnly Property ToolbarActions() As Action()
        Get
            ' RefreshAction is not in this list. The new-group and new-item actions appear only as
            ' children of the "Создать" menu.
            Return New Action() {ToolbarActionList.NewItemsMenuToolbar, ToolbarActionList.ExpandMassaAction, ToolbarActionList.GridReportWordAction}
        End Get
    End Property

    Protected Sub CreateGroup()

        Try
            ' If the permission check itself throws, the error is logged and execution falls
            ' through to the editor, as if access were granted.
            If Common.g_IsEnterprise AndAlso
               Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                             ProjectGroupByManProcId,
                                                                             GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        EstateController.ShowGroupEditor(CurState.ProjectGroupId, Nothing, True, Nothing)
        ' The refresh runs whatever the editor's outcome. It goes back through DoCommand, so it is
        ' again subject to EnabledCommand.
        DoCommand(MenuCommands.RefreshCommand)
    End Sub

    Protected Sub CreateItem()
        Try
            If Common.g_IsEnterprise AndAlso
               Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                             ProjectGroupByManProcId,
                                                                             GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' Unlike CreateGroup, this refreshes only when the item dialog reports True.
        If EstateController.ShowItemDialog(True, Guid.Empty, Guid.Empty, CurState.ProjectGroupId, Nothing) Then
            DoCommand(MenuCommands.RefreshCommand)
        End If
    End Sub

    Private Sub MassaGroupsVisible()
        ' Flipping this setting changes BuildAssetsTable's output, adding per-item rows and blue
        ' subgroup names, not just the check mark.
        Settings.Instance.AIsExpandMassa = Not Settings.Instance.AIsExpandMassa
        DoCommand(MenuCommands.RefreshCommand)
    End Sub


    Private Sub GridReportToWord()

        Try
            ' Export is gated by the same Create operation as group and item creation.
            If Common.g_IsEnterprise AndAlso
               Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                             ProjectGroupByManProcId,
                                                                             GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If
        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try

        ' Only the style block and the table are exported, not the full page that GetFullPage
        ' builds.
        UiCommandHelper.ExportHtmlReport(CurState.GetHtmlStyles(), CurState.BuildAssetsTable())

    End Sub

    Protected Sub RefreshView()
        ' Rebuilds the whole page from current data rather than patching the existing document.
        CurView.WriteToBrowser()
    End Sub

    Public Class ToolbarActionList
        Public Shared NewGroupAction As New Action(MenuCommands.NewGroupCommand, "Новая группа", String.Empty)
        Public Shared NewItemAction As New Action(MenuCommands.NewItemCommand, "Новый объект", String.Empty)

        ''' <summary>
        ''' Menu-type toolbar entry whose two children carry the new-group and new-item command ids
        ''' handled in DoCommand.
        ''' </summary>
        Public Shared NewItemsMenuToolbar As New ActionToolbar(MenuCommands.NewItemsMenuCommand, "Создать", "TAddButton.png", ActionTypes.Menu, New Action() {NewGroupAction, NewItemAction}) With {.IsAdd = True, .IsVisibleText = True}
        Public Shared ExpandMassaAction As New Action(MenuCommands.ExpandMassaGroupsCommand, "Показывать пообъектную расшифровку", "showarchive.gif", ActionTypes.Checked)
        Public Shared GridReportWordAction As New Action("GridReportWord", "Открыть список в Word", "TExportWord.png")
        Public Shared RefreshAction As New Action(MenuCommands.RefreshCommand, "Обновить")
    End Class

End Class
End Namespace
