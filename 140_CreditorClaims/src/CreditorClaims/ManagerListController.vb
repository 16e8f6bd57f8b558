' Runs the managers list form. Command strings from the toolbar, popup menu, mouse and keys are
' mapped to handlers here. Commands that act on one manager are enabled only while a grid row is
' selected, and the grouping options are shown as checked according to the grid's group templates.
' DoCommand runs a command only if EnabledCommand allows it, shows a wait cursor meanwhile,
' reports any exception in an error box and then restores the cursor. Handlers open modal dialogs
' or change the grid settings, then refresh the form's manager list, reading the selection from
' the ManagerListViewState held by the view.
Imports System.Windows.Forms
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Helpers
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports log4net
Imports Action = OBVEVO.UIBase.Action

Namespace CreditorClaims
Public Class ManagerListController
    Inherits AMABaseController


    ''' <summary>
    ''' Written to only when the enterprise permission check in NewManager throws.
    ''' </summary>
    Private Shared ReadOnly _logger As ILog = LogManager.GetLogger(GetType(ManagerListController))

#Region " Constructor, Properties "

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' The view passed to the constructor must be a ManagerListForm, since View is converted to
    ''' that type implicitly on every access.
    ''' </summary>
    Public ReadOnly Property ParentControl() As ManagerListForm
        Get
            Return View
        End Get
    End Property

    Public ReadOnly Property ManagerListState() As ManagerListViewState
        Get
            Return CType(View.State, ManagerListViewState)
        End Get
    End Property

#End Region

#Region " UpdateUI "

    ''' <summary>
    ''' Delete, its Delete-key alias and Properties need a selected row because their handlers read
    ''' CurrentManagerID, which dereferences CurrentRow; every other command is left to the base
    ''' controller.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Select Case command
            Case CommandNames.DeleteManagerCommand, "BDelete", CommandNames.ManagerPropertiesCommand
                Return ManagerListState.IsSelected
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    ''' <summary>
    ''' Drives the checked item of the group-by combo: SRO is checked when the first group template
    ''' groups by "memberof", and "no groups" when there are no templates; any other command is
    ''' reported unchecked.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Select Case command
            Case CommandNames.GroupBySroCommand
                ' Guards the GroupTemplates(0) lookup below against an empty collection.
                If ParentControl.ManagerList.Grid.GroupTemplates.Count = 0 Then
                    Return False
                Else
                    Return ParentControl.ManagerList.Grid.GroupTemplates(0).GroupBy = "memberof"
                End If
            Case CommandNames.NoGroupsCommand
                Dim groupCount = ParentControl.ManagerList.Grid.GroupTemplates.Count
                Return groupCount = 0
            Case Else
                Return False
        End Select
    End Function

#End Region

#Region " DoCommand "

    ''' <summary>
    ''' Set at the start of DoCommand, even for a command that then turns out to be disabled.
    ''' </summary>
    Dim _currentCommand As String
    ''' <summary>
    ''' The array order fixes the toolbar layout; the grid report action arrives back as
    ''' "GridReport", and GroupByAction is the combo whose items send NoGroups and GroupBySRO.
    ''' </summary>
    Public _toolbarActions As Action() = New Action() {ToolbarActions.NewManagerAction, ToolbarActions.ManagerPropertiesAction, ToolbarActions.DeleteManagerAction, ActionCatalog.ActionDefinitions.EmptyAction, GridViewBase.ActionDefinitions.GridReportAction, ActionCatalog.ActionDefinitions.EmptyAction, ActionCatalog.ActionDefinitions.EmptyAction, ToolbarActions.GroupByAction}
    ''' <summary>
    ''' Shown on right click, offering only create, properties and delete.
    ''' </summary>
    Public _popupActions As Action() = New Action() {ToolbarActions.NewManagerAction, ToolbarActions.ManagerPropertiesAction, ToolbarActions.DeleteManagerAction}

    Public Overrides Sub DoCommand(ByVal command As String)
        _currentCommand = command
        ' A disabled command is dropped without any message.
        If EnabledCommand(command) Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                Select Case command
                    ' A double click, the Enter key and the Properties command all open the
                    ' selected manager.
                    Case "DClick", "BEnter", CommandNames.ManagerPropertiesCommand
                        DClick()
                    Case "RClick"
                        Dim popupMenu = New PopupMenuHelper(_popupActions, Me, New IconList().GetType())
                        popupMenu.ShowPopupMenu()
                    ' Consumed here so it never reaches the base controller.
                    Case "ResizeCtrl"
                    Case CommandNames.NewManagerCommand, "BInsert"
                        NewManager()
                    Case CommandNames.DeleteManagerCommand, "BDelete"
                        DeleteManager()
                    Case CommandNames.GroupBySroCommand
                        GroupBySRO()
                    Case CommandNames.NoGroupsCommand
                        NoGroups()
                    Case "GridReport"
                        BuildReport()
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                ' Exceptions from any handler end here and are not rethrown; the Finally block
                ' still resets the cursor.
                Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub DClick()
        ManagerDetails(ManagerListState.CurrentManagerID)
    End Sub

    ''' <summary>
    ''' The permission check runs only when the enterprise flag is set, and a check that throws is
    ''' logged and counts as a denial. Passing Guid.Empty to ManagerDetails opens the creation
    ''' dialog.
    ''' </summary>
    Private Sub NewManager()

        Dim permissionDenied As Boolean = False
        If Common.g_IsEnterprise Then

            Try

                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AppCommands.Manager.Create) Then
                    Alert.Warning(Nothing, PermissionChecker.NotEnoughSuperuserAccessLevel())
                    permissionDenied = True
                End If

            Catch ex As Exception
                _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                permissionDenied = True

            End Try

        End If

        If Not permissionDenied Then
            ManagerDetails(Guid.Empty)
        End If

    End Sub

    ''' <summary>
    ''' Guid.Empty selects creation mode: the search form opens in addition mode and the list is
    ''' refreshed however it closes. Any other ID opens the properties form, and only an OK result
    ''' stores the form's ManagerId as the selection and refreshes the list.
    ''' </summary>
    Private Sub ManagerDetails(ByVal managerId As Guid)
        If managerId = Guid.Empty Then
            Using newManager As New ManagerSearchForm2(ManagerSearchForm2.StartMode.AdditionManager, False)
                newManager.ShowDialog(ParentControl)
            End Using
            ParentControl.RefreshManagers()
        Else
            Using managerDetail As New FormManagerProps(managerId, False)
                If managerDetail.ShowDialog(ParentControl) = DialogResult.OK Then
                    ManagerListState.SelectedManagerId = managerDetail.ManagerId
                    ParentControl.RefreshManagers()
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' After the user confirms, a manager still linked to procedures is not deleted; the user is
    ''' told the manager's full name and asked to remove or reassign those procedures. Otherwise the
    ''' row is deleted, the stored selection is reset to Guid.Empty so it no longer names the
    ''' removed manager, and the list is refreshed.
    ''' </summary>
    Private Sub DeleteManager()
        If Alert.YesNo(ParentControl, "Вы действительно хотите удалить управляющего?") Then
            If OBVEVO.Data.BO.ManagerProcedureBO.ContainsManager(ManagerListState.CurrentManagerID) Then
                Alert.Info(ParentControl, "С управляющим " & OBVEVO.Common.StringUtils.FullName(ManagerListState.CurrentManager.firstname, ManagerListState.CurrentManager.middlename, ManagerListState.CurrentManager.lastname) & " связаны процедуры. Необходимо удалить эти процедуры или сменить в них управляющего.")
            Else
                OBVEVO.Data.BO.ManagerBO.Delete(ManagerListState.CurrentManagerID)
                ManagerListState.SelectedManagerId = Guid.Empty
                ParentControl.RefreshManagers()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the "memberof" column while the grid is grouped by it. NoGroups reverses this by
    ''' showing the column and clearing the groups. Either change takes effect through the refresh.
    ''' </summary>
    Private Sub GroupBySRO()
        ParentControl.ManagerGridSettings.GetColumnSettings("memberof").Visible = False
        GridHelper.SetGroupsGridInfo(ParentControl.ManagerGridSettings, New String() {"memberof"})
        ParentControl.RefreshManagers()
    End Sub

    Private Sub NoGroups()
        ParentControl.ManagerGridSettings.GetColumnSettings("memberof").Visible = True
        GridHelper.SetGroupsGridInfo(ParentControl.ManagerGridSettings, New String() {})
        ParentControl.RefreshManagers()
    End Sub

    Private Sub BuildReport()
        UiCommandHelper.ExportGridReport(ParentControl.ManagerList.Grid, False)
    End Sub

    ''' <summary>
    ''' These command strings link the actions to EnabledCommand, CheckedCommand and DoCommand.
    ''' GroupByCommand names only the combo itself and has no case in DoCommand, so it goes to the
    ''' base controller.
    ''' </summary>
    Public Class CommandNames
        Public Const NewManagerCommand As String = "NewManager"
        Public Const ManagerPropertiesCommand As String = "ManagerProperties"
        Public Const DeleteManagerCommand As String = "DeleteManager"
        Public Const GroupBySroCommand As String = "GroupBySRO"
        Public Const NoGroupsCommand As String = "NoGroups"
        Public Const GroupByCommand As String = "GroupBy"
    End Class

    Public Class ToolbarActions
        Public Shared NewManagerAction As New Action(CommandNames.NewManagerCommand, "Новый управляющий", "new.gif")
        Public Shared ManagerPropertiesAction As New Action(CommandNames.ManagerPropertiesCommand, "Свойства управляющего", "edit.gif")
        Public Shared DeleteManagerAction As New Action(CommandNames.DeleteManagerCommand, "Удалить управляющего", "del.gif")
        Public Shared NoGroupsAction As New Action(CommandNames.NoGroupsCommand, "без группировки")
        Public Shared GroupBySroAction As New Action(CommandNames.GroupBySroCommand, "СРО")
        ''' <summary>
        ''' The combo's items send NoGroups and GroupBySRO, and CheckedCommand decides which of them
        ''' appears checked.
        ''' </summary>
        Public Shared GroupByAction As New Action(CommandNames.GroupByCommand, "Группировать по", "", ActionTypes.ComboBox, New Action() {NoGroupsAction, GroupBySroAction})

    End Class

#End Region

End Class
End Namespace
