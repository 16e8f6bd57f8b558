' Hosts the procedure selector bar of the main window: a drop-down menu of procedures with a
' search box, plus buttons for registering a procedure, showing closed procedures, printing lists,
' and opening the monitoring-procedures window and data-showcase commands. Init must run first: it
' creates the UCProcedureSelectorState that the bindings use and that Refresh, the keyboard
' handlers and the show-closed toggle read. Registering a new procedure runs the registrar wizard,
' then a finish dialog whose chosen follow-up action opens another form. Navigation to a chosen
' procedure goes through the MainController singleton's DoGoToProcedure overloads, and list
' refreshes go through its "RefreshProcedureList" command.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports OBVEVO.Reports.BO
Imports GARTARO.Documents
Imports GARTARO.Documents.Implement
Imports System.Windows.Controls.Primitives
Imports GARTARO.MonitoringProcedures.Seed
Imports GARTARO.MonitoringProcedures.ProcedureList
Imports GARTARO.MonitoringProcedures.ProcedureList.Controllers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.Common
Imports GARTARO.Common.CS
Imports GARTARO.MonitoringProcedures.Main
Imports GARTARO.MonitoringProcedures.KommersantMessages
Imports GARTARO.MonitoringProcedures.KommersantMessages.Controllers
Imports GARTARO.MonitoringProcedures.KommersantMessages.Services
Imports GARTARO.CreditorMeetings.Core
Imports GARTARO.MonitoringProcedures.CreditorClaim
Imports GARTARO.MonitoringProcedures.CreditorClaim.Interfaces
Imports GARTARO.MonitoringProcedures.RSKS
Imports GARTARO.Settings
Imports GARTARO.NameDeclension.Core
Imports GARTARO.NameDeclension.Data
Imports GARTARO.PacketRequest
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Core.Interfaces
Imports GARTARO.PacketRequest.Forms
Imports GARTARO.PacketRequest.Forms.Interfaces
Imports OBVEVO.Domain.PacketRequest
Imports CreditorClaims
Imports App.Messaging

Namespace OBVEVO.UI
Partial Public Class UCProcedureSelector
    Inherits UserControl

    Private Shared _log As ILog = LogManager.GetLogger(GetType(UCProcedureSelector))
    ''' <summary>
    ''' Counts every Refresh call, including calls made before Init has created State; the
    ''' register-form auto-open waits until this passes 1.
    ''' </summary>
    Private RefreshCount As Int32 = 0

    Public State As UCProcedureSelectorState
    ''' <summary>
    ''' Cleared the first time InitRegisterFormIfEmptyProcedureList opens the registrar, so the
    ''' automatic prompt appears at most once per control instance.
    ''' </summary>
    Private AutoOpenRegisterForm As Boolean = True

    ''' <summary>
    ''' Placeholder entries shown in place of real procedures; when one of them heads the list,
    ''' Enter selects nothing.
    ''' </summary>
    Private ReadOnly ProhibitedToSelectTypes As Type() = {GetType(AllProceduresIsClosedItem), GetType(SearchEmptyProcedureItem)}

    ''' <summary>
    ''' The state object becomes the DataContext, so the XAML bindings and the code-behind share the
    ''' same instance.
    ''' </summary>
    Public Sub Init()
        State = New UCProcedureSelectorState()
        Me.DataContext = State
    End Sub

    ''' <summary>
    ''' A Refresh before Init only increments the counter. From the second Refresh on, while
    ''' auto-open is still enabled, it may launch registration.
    ''' </summary>
    Public Sub Refresh()
        RefreshCount += 1
        If State Is Nothing Then Return
        State.Refresh()

        If RefreshCount > 1 And AutoOpenRegisterForm Then InitRegisterFormIfEmptyProcedureList()
    End Sub

    ''' <summary>
    ''' Runs the registrar only when the current list entry is the "create procedure" item, meaning
    ''' there is no real procedure to show, and at least one manager record exists.
    ''' </summary>
    Private Sub InitRegisterFormIfEmptyProcedureList()
        If (TypeOf State.CurrentProcedure Is CreateProcedureItem) And (BO.ManagerBO.GetAll(Nothing).Manager.Count > 0) Then
            AutoOpenRegisterForm = False
            RegisterNewProcedure(WorkspaceState.CurrentManagerId)
        End If
    End Sub

    ''' <summary>
    ''' In enterprise mode the user needs the create-procedure permission, and the manager id starts
    ''' empty so that RegisterNewProcedure falls back to the user's own manager. Otherwise the
    ''' workspace's current manager is used directly.
    ''' </summary>
    Private Sub NewProc_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Common.Common.g_IsEnterprise Then
            Dim managerId = Guid.Empty
            If Not Global.GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AppCommands.ManagerProcedure.Create) Then
                Alert.Warning(Nothing, Global.GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                e.Handled = True
                Exit Sub
            End If

            RegisterNewProcedure(managerId)
            e.Handled = True
            Exit Sub
        End If

        Dim manId As Guid = WorkspaceState.CurrentManagerId
        RegisterNewProcedure(manId)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Refuses in local-database mode and when no manager record exists. Otherwise it runs the
    ''' registration wizard and acts on the TempRecordsContainer it returns. Every path that gets
    ''' past those two checks ends with a procedure-list refresh.
    ''' </summary>
    Private Sub RegisterNewProcedure(ByVal managerId As Guid)
        If Common.Settings.Instance.IsLocalDB Then
            Alert.Warning(Nothing, "Регистрация процедуры недоступна в автономном режиме. Для регистрации процедуры перейдите в основной режим.")
            Exit Sub
        End If

        If BO.ManagerBO.GetAll(Nothing).Manager.Count = 0 Then
            Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
            Exit Sub
        End If


        ' An empty id, as passed from the enterprise branch, is replaced by the current user's
        ' manager id when the user has one; otherwise the registrar receives Guid.Empty.
        If (managerId = Guid.Empty) AndAlso (WorkspaceState.CurrentUser.ManagerId <> Guid.Empty) Then
            managerId = WorkspaceState.CurrentUser.ManagerId
        End If

        Dim regProcForm As New ProcedureRegistrar(managerId, WorkspaceState.CurrentUser.Id)
        Dim result As Global.GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer = regProcForm.RunRegistration

        ' On success the controller is notified and the list refreshed before the new rows are
        ' read. The finish dialog is built from the first debtor row and the first
        ' manager-procedure row, so both lookups must return at least one row.
        If result.IsRegisterFinished Then
            CType(AMABaseController.Instance, MainController).OnProcedureRegistered()
            CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
            Dim debtorData As DeptorDS = BO.DeptorBO.GetById(result.DebtorId)
            Dim manProcDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(result.ManProcId)
            Dim frmAfterNewProcedure As ProcedureFinishForm = New ProcedureFinishForm(debtorData.Deptor(0).name, manProcDS.ManagerProcedure(0).procedure_id)
            frmAfterNewProcedure.ShowDialog()
            ' OK navigates to the new procedure first and then runs the follow-up action the
            ' dialog recorded; closing the dialog any other way only navigates.
            If frmAfterNewProcedure.DialogResult = DialogResult.OK Then
                CType(AMABaseController.Instance, MainController).DoGoToProcedure(manProcDS.ManagerProcedure(0).manproc_id)
                Select Case frmAfterNewProcedure.ResultAction
                    Case "ShowDebtorProperty"
                        Dim dl As New DebtorForm(manProcDS.ManagerProcedure(0).manproc_id)
                        dl.ShowDialog()
                    Case "ShowPacketGenerate"
                        Dim parentForm As Form = Nothing
                        If Not AMABaseController.Instance.View Is Nothing Then
                            parentForm = TryCast(AMABaseController.Instance.View, Form)
                        End If

                        ' Physical-person procedures use the unified packet-request form unless
                        ' the settings ask for the old one; every other case uses
                        ' PacketRequestForm.
                        If DBCommon.ProcedureForPhysical(manProcDS.ManagerProcedure(0).procedure_id) AndAlso Not Settings.Instance.UseOldPacketRequest Then

                            Dim unionPacketRequestBridge = New PacketRequestHost(manProcDS.ManagerProcedure(0).manager_id,
                                                                                 manProcDS.ManagerProcedure(0).deptor_id,
                                                                                 manProcDS.ManagerProcedure(0).manproc_id,
                                                                                 manProcDS.ManagerProcedure(0).procedure_id,
                                                                                 parentForm)

                            Dim unionPacketRequestExternal As UnionPacketRequestExternal = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(
                                DB.g_Connection,
                                unionPacketRequestBridge,
                                Nothing, False)

                            ' The host is given the unified form as owner before the form is shown
                            ' modally over the main view; Using disposes the form once the dialog
                            ' closes.
                            Using unionPacketRequestForm As New UnionPacketRequestForm(unionPacketRequestExternal, PathHelper.FormsPath, PacketRequestKind.Manager)
                                unionPacketRequestBridge.SetOwner(unionPacketRequestForm)

                                unionPacketRequestForm.ShowDialog(parentForm)

                            End Using
                        Else
                            Dim commandParam As String() = Nothing

                            Dim sendMode As New PacketRequestForm(manProcDS.ManagerProcedure(0).manproc_id, PartyKind.Debtor, Nothing)

                            ' Supplementary files chosen in the old form are mail numbers; when
                            ' there are any, they become the selected rows of the main grid.
                            If sendMode.ShowDialog(parentForm) = DialogResult.OK Then
                                commandParam = sendMode._supplementaryFiles

                                If (commandParam IsNot Nothing) AndAlso (commandParam.Length > 0) Then SelectMailOut(commandParam)

                            End If
                        End If
                    Case "ShowProcedureProperty"
                        Dim currentManagerProcedure As New ManagerProcedureForm(manProcDS.ManagerProcedure(0).manproc_id, Nothing)
                        currentManagerProcedure.ShowDialog(AMABaseController.Instance.View)
                    Case "PrepareFedresursMessage"
                        CType(AMABaseController.Instance, MainController).FinishProcedureRegister("Завершение регистрации процедуры", Nothing)
                        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(77, Nothing)
                End Select
            Else
                CType(AMABaseController.Instance, MainController).DoGoToProcedure(manProcDS.ManagerProcedure(0).manproc_id)
            End If
        Else
            ' An unfinished registration can ask for the old manager-procedure form, which opens
            ' with empty debtor and procedure ids for the current manager.
            If result.IsUseOldForm Then
                Dim regFrm As New ManagerProcedureForm(WorkspaceState.CurrentManagerId, Guid.Empty, Guid.Empty)
                regFrm.ShowDialog(AMABaseController.Instance.View)
            End If
        End If
        CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
    End Sub

    ''' <summary>
    ''' Replaces the grid selection with the rows whose "_mail_no" cell text equals one of the given
    ''' numbers. For {"12","15"}, with only row 12 in the grid, just that row ends up selected;
    ''' numbers with no matching row are skipped.
    ''' </summary>
    Private Sub SelectMailOut(ByVal mailNumbers As Object())
        Dim gridView = CType(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid

        gridView.SelectedRows.Clear()

        For Each item In mailNumbers
            Dim id = CStr(item)
            ' Only the first row with a matching number is taken, and matching compares the cell
            ' value's string form exactly.
            Dim mailOutRow = gridView.DataRows.Cast(Of Xceed.Grid.DataRow).FirstOrDefault(Function(row) row.Cells("_mail_no").Value.ToString() = id)

            If mailOutRow IsNot Nothing Then gridView.SelectedRows.Add(mailOutRow)

        Next
    End Sub


    ''' <summary>
    ''' The flag lives in the shared settings, so flipping it also changes which debtors
    ''' PrintDebtor_Click prints; the procedure list is rebuilt at once.
    ''' </summary>
    Private Sub ShowClosed_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Settings.Instance.AManagerProcedureShowClosed = Not Settings.Instance.AManagerProcedureShowClosed
        State.InitProcedures()
        e.Handled = True
    End Sub


    ''' <summary>
    ''' The state is told whether the menu's vertical scrollbar is currently shown, and the search
    ''' box's visibility follows from that.
    ''' </summary>
    Private Sub svContent_ScrollChanged(ByVal sender As Object, ByVal e As ScrollChangedEventArgs)
        Dim scrollViewer = DirectCast(sender, ScrollViewer)
        State.UpdateSearchVisible(scrollViewer.ComputedVerticalScrollBarVisibility = Visibility.Visible)
    End Sub

    ''' <summary>
    ''' The Excel printout is built from the main form's procedure list, not from the menu's
    ''' filtered items.
    ''' </summary>
    Private Sub Print_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim controller = CType(AMABaseController.Instance, MainController)
        ReportBO.PrintManagerProcedureList(controller.AMAState.MainForm.ProceduresList)
        Analytics.GoogleAnalytics.Instance.SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
        controller.DoSendStatisticToDatamart(98, Nothing)
    End Sub

    ''' <summary>
    ''' Prints all debtors when closed procedures are shown, otherwise only those with open
    ''' procedures.
    ''' </summary>
    Private Sub PrintDebtor_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If Settings.Instance.AManagerProcedureShowClosed Then
            ReportBO.PrintDeptorList(BO.DeptorBO.GetAll(True, Nothing))
        Else
            ReportBO.PrintDeptorList(BO.DeptorBO.GetOpened)
        End If

    End Sub


#Region "procedures menu"

    ''' <summary>
    ''' Focus goes to the menu and then to its top item before the submenu is toggled, so keyboard
    ''' input reaches the menu once it opens.
    ''' </summary>
    Public Sub ToggleProceduresMenu()

        _menuProcs.Focus()
        _menuMainItem.Focus()
        _menuMainItem.IsSubmenuOpen = Not _menuMainItem.IsSubmenuOpen
    End Sub

    Private Sub FocusAndSelectTextSearch()
        Dim txtSearch = GetSearchControl()

        If txtSearch IsNot Nothing AndAlso txtSearch.Visibility = Windows.Visibility.Visible Then
            txtSearch.SelectAll()
            txtSearch.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The search box belongs to the menu item's template, so it must be looked up by name on each
    ''' use. Before the template is applied, or when the part is missing, the result is Nothing.
    ''' </summary>
    Private Function GetSearchControl() As TextBox
        Dim obj = _menuMainItem.Template.FindName("txtSearch", _menuMainItem)

        Return If(obj IsNot Nothing, TryCast(obj, UCProcMenuSearch).txtSearch, Nothing)
    End Function

    Private Function GetProcedureListControl() As VirtualizingStackPanel
        Dim obj = _menuMainItem.Template.FindName("ProcedureList", _menuMainItem)

        Return TryCast(obj, VirtualizingStackPanel)
    End Function

    ''' <summary>
    ''' Each time the popup opens, its height is capped for the current screen and the search text
    ''' is selected for retyping.
    ''' </summary>
    Private Sub ProceduresPopup_Opened(ByVal sender As Object, ByVal e As EventArgs)

        SetProcedureListHeightByScale()

        FocusAndSelectTextSearch()

    End Sub

    ''' <summary>
    ''' Caps the scroll viewer at 60% of the height of the screen under the cursor, comparing in
    ''' device pixels. Example: a 1080-pixel screen gives 648; at scale 1.5, a MaxHeight of 500 is
    ''' 750 device pixels, so it becomes 648 / 1.5 = 432. A smaller MaxHeight is left unchanged.
    ''' </summary>
    Private Sub SetProcedureListHeightByScale()
        Dim currentScreen = System.Windows.Forms.Screen.FromPoint(System.Windows.Forms.Cursor.Position)
        Dim screenHeight = currentScreen.Bounds.Height

        Dim maxToolbarHeight = screenHeight * 0.6
        Dim source = PresentationSource.FromVisual(Me)
        If source IsNot Nothing Then
            Dim scale = source.CompositionTarget.TransformToDevice.M11

            Dim svContent = TryCast(_menuMainItem.Template.FindName("svContent", _menuMainItem), ScrollViewer)

            If svContent IsNot Nothing AndAlso svContent.MaxHeight * scale > maxToolbarHeight Then
                svContent.MaxHeight = maxToolbarHeight / scale
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking inside the list takes keyboard focus away from the search box, so that keys act on
    ''' the menu items.
    ''' </summary>
    Private Sub VirtualizingStackPanel_PreviewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ClearTextSearchFocus()

    End Sub

    ''' <summary>
    ''' Disabling an element makes WPF drop its keyboard focus. The original IsEnabled and IsTabStop
    ''' values are put back at once, so only the focus changes.
    ''' </summary>
    Private Sub ClearTextSearchFocus()
        Dim txtSearch = GetSearchControl()
        If Not (txtSearch Is Nothing) Then
            If txtSearch.Visibility = Windows.Visibility.Visible Then
                Dim enabled = txtSearch.IsEnabled
                Dim tabstop = txtSearch.IsTabStop
                txtSearch.IsEnabled = False
                txtSearch.IsTabStop = False

                txtSearch.IsEnabled = enabled
                txtSearch.IsTabStop = tabstop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Previewing keys on the menu item routes them between the search box and the list. Alt chords
    ''' are swallowed while the search box has focus.
    ''' </summary>
    Private Sub _menuMainItem_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyboardDevice.Modifiers = ModifierKeys.Alt Then
            Dim txtSearch As TextBox = GetSearchControl()
            If txtSearch IsNot Nothing AndAlso txtSearch.IsFocused Then
                e.Handled = True
                Return
            End If
        End If
        Select Case e.Key
            Case Key.Enter
                Dim txtSearch = GetSearchControl()
                ' Enter in the search box is left to the box. Anywhere else it opens the
                ' highlighted procedure.
                If txtSearch Is Nothing OrElse Not txtSearch.IsFocused Then
                    SelectProcedureByKeyboard()
                    e.Handled = True
                End If
            Case Key.Down
                Dim txtSearch = GetSearchControl()
                ' Down moves from the search box into the list by focusing its first item.
                If txtSearch IsNot Nothing AndAlso txtSearch.IsFocused Then
                    FocusFirstProcedureItem()
                    e.Handled = True
                End If
            Case Key.Back
                Dim txtSearch = GetSearchControl()
                If txtSearch IsNot Nothing AndAlso Not txtSearch.IsFocused Then txtSearch.Focus()
            ' Escape and the arrow keys pass through untouched so that the menu's own navigation
            ' still works.
            Case Key.Escape, Key.Left, Key.Up, Key.Right
            Case Else
                ' In the Key enum D0..Z covers the top-row digits and the letters, and
                ' NumPad0..NumPad9 covers the keypad digits. Any of these sends focus back to the
                ' search box.
                If (Key.D0 <= e.Key AndAlso e.Key <= Key.Z) OrElse (Key.NumPad0 <= e.Key AndAlso e.Key <= Key.NumPad9) Then
                    Dim txtSearch = GetSearchControl()
                    If txtSearch IsNot Nothing AndAlso Not txtSearch.IsFocused Then txtSearch.Focus()
                End If
        End Select
    End Sub

    Private Sub FocusFirstProcedureItem()

        Dim procsList = GetProcedureListControl()
        If procsList IsNot Nothing AndAlso procsList.Children IsNot Nothing AndAlso procsList.Children.Count > 0 Then
            procsList.Children(0).Focus()
        End If

    End Sub

    ''' <summary>
    ''' Opens the highlighted menu entry unless it is already the current procedure. The menu closes
    ''' only when a procedure is opened.
    ''' </summary>
    Private Sub SelectProcedureByKeyboard()
        If State.Procedures.Count > 0 AndAlso ProhibitedToSelectTypes.Contains(State.Procedures(0).[GetType]()) Then
            Return
        End If

        Dim procsList = GetProcedureListControl()
        If procsList IsNot Nothing AndAlso procsList.Children IsNot Nothing Then
            For Each item In procsList.Children
                If TypeOf item Is MenuItem Then
                    Dim procMenuItem = DirectCast(item, MenuItem)
                    If procMenuItem.IsHighlighted Then
                        Dim proc = TryCast(procMenuItem.DataContext, ProcedureItem)
                        If proc IsNot Nothing AndAlso Not proc.IsCurrent Then

                            Dim controller = CType(AMABaseController.Instance, MainController)
                            Dim manprocDs = BO.ManagerProcedureBO.GetByManProcId(proc.Id)

                            ' When no manager-procedure row exists for the id, navigation is still
                            ' requested, but with all three ids empty.
                            If manprocDs.ManagerProcedure.Count > 0 Then
                                Dim manprocRow = manprocDs.ManagerProcedure(0)
                                controller.DoGoToProcedure(manprocRow.manager_id, manprocRow.deptor_id, manprocRow.procedure_id)
                                _menuMainItem.IsSubmenuOpen = False
                                Return
                            Else
                                controller.DoGoToProcedure(Guid.Empty, Guid.Empty, Guid.Empty)
                                _menuMainItem.IsSubmenuOpen = False
                                Return
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub


#End Region

    Private Sub btnRegPetition_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AMABaseController.Instance.DoCommand("OpenDatamartRegPetition")
        SendStatisticToGoogleAnalytics("Зарегистрировать согласие на назначение АУ")
    End Sub

    Private Sub btnOpenConsents_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AMABaseController.Instance.DoCommand("OpenDatamartConsents")
        SendStatisticToGoogleAnalytics("Согласия на Витрине данных")
    End Sub

    ''' <summary>
    ''' Builds the tab list in a fixed order (procedure list, messages, the optional publication
    ''' tab, creditor claims) and shows the window modally. After it closes, any procedure picked in
    ''' the procedure-list tab becomes the current one.
    ''' </summary>
    Private Sub btnOpenMonitoringProcedures_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim baseController = TryCast(AMABaseController.Instance, MainController)
        If baseController IsNot Nothing Then baseController.DoSendStatisticToDatamart(370, Nothing)

        Dim tabs = New List(Of ITabInfo)()
        Dim procedureListTab = GetProcedureListTab()
        Dim kommersantMessagesTab = GetKommersantMessagesTab()

        tabs.Add(procedureListTab)
        tabs.Add(kommersantMessagesTab)


        ' The publication tab is added only when the application settings enable it.
        If CommonSettings.AMASettings.IsShowRSKS Then
            Dim kommersPubTab = GetKommersPubTab()
            tabs.Add(kommersPubTab)
        End If

        tabs.Add(GetCreditorClaimTab())

        Dim bridge = New MonitoringProceduresBridge()
        Dim controller As New MonitoringProceduresController(bridge, tabs)
        Dim indexPath = New Uri(IO.Path.Combine(PathHelper.FormsPath, "monitoring_procedures.index.html")).ToString()
        Using form As New FormMonitoringProcedures(controller, indexPath)

            ' The dialog is owned by the main form when the controller is a MainController;
            ' otherwise the owner is Nothing.
            form.ShowDialog(TryCast(AMABaseController.Instance, MainController)?.AMAState.MainForm)
        End Using
        If procedureListTab.SelectedManprocId.HasValue Then
            baseController?.DoGoToProcedure(procedureListTab.SelectedManprocId.Value)
        End If
    End Sub

    Private Function GetProcedureListTab() As ProcedureListTabExternal
        Dim controller As New ProcedureListController(New RegionProcedureBridge())
        Dim indexPath = IO.Path.Combine(PathHelper.FormsPath, "MonitoringProcedures\tabs\proceduresListTab.index.html")
        Return New ProcedureListTabExternal(controller, indexPath)
    End Function

    ''' <summary>
    ''' The controller and the message provider each get their own bridge instance, and both use the
    ''' same person-name decliner.
    ''' </summary>
    Private Function GetKommersantMessagesTab() As KommersantMessagesTabExternal
        Dim decliner = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(DB.g_Connection))
        Dim controller = New KommersantMessagesController(New KommersantMessagesBridge(), New KommersantMessageProvider(New KommersantMessagesBridge(), New SubmitionMessageService(decliner)), New ApplicationGenerationService(), decliner)
        Dim indexPath = IO.Path.Combine(PathHelper.FormsPath, "MonitoringProcedures\tabs\kommersantMessagesTab.index.html")
        Return New KommersantMessagesTabExternal(controller, indexPath)
    End Function

    Private Function GetCreditorClaimTab() As CreditorClaimTabExternal
        Dim bridge As IBridgeCreditorClaimTab = New CreditorClaimBridge()
        Return New CreditorClaimTabExternal(bridge)
    End Function


    ''' <summary>
    ''' Reads the first record of the current manager for its INN, so that manager must exist. Here
    ''' one messages bridge is shared by the tab and its message provider.
    ''' </summary>
    Private Function GetKommersPubTab() As KommersPubTabExternal
        Dim bridge As New KommersPubBridge()
        Dim decliner = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(DB.g_Connection))
        Dim manager = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)
        Dim licenceId As String = Nothing
        ' The licence id stays Nothing when there is no current licence; a licence without an id
        ' yields an empty string instead.
        If LicenseManager2.CurrentLicense IsNot Nothing Then
            licenceId = LicenseManager2.CurrentLicense.license_id
            If licenceId Is Nothing Then licenceId = String.Empty
        End If


        Dim messagesBridge = New KommersantMessagesBridge()

        Return New KommersPubTabExternal(licenceId, manager.inn, Settings.Instance.RSKSKommersPubLink, messagesBridge, bridge, New KommersantMessageProvider(messagesBridge, New SubmitionMessageService(decliner)), DB.g_Connection)
    End Function

    ''' <summary>
    ''' The same text is sent as both the action and the label of the analytics event.
    ''' </summary>
    Private Sub SendStatisticToGoogleAnalytics(ByVal code As String)
        Analytics.GoogleAnalytics.Instance.SendAction("Модуль назначения", code, code)
    End Sub

    ''' <summary>
    ''' Marking the request handled stops the enclosing ScrollViewer from scrolling on its own each
    ''' time an item gets focus.
    ''' </summary>
    Private Sub VirtualizingStackPanel_RequestBringIntoView(ByVal sender As Object, ByVal e As RequestBringIntoViewEventArgs)

        e.Handled = True

    End Sub
End Class
End Namespace
