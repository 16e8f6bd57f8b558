' Implements the procedure selector control: a drop-down menu listing the manager's procedures
' with a search box, plus buttons for registering a new procedure, printing lists and opening
' procedure monitoring. Init creates the UCProcedureSelectorState that serves as DataContext, and
' most handlers read it, so Init must run before Refresh or any click. Registration runs through
' ProcedureRegistrar, then a finish dialog whose PendingAction picks a follow-up form, and ends by
' asking the MainController to refresh the procedure list. Keyboard handlers move focus between
' the search box and the list items, both found by name in the menu item's template. The
' monitoring button assembles tab objects in a fixed order and shows them in one modal form.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Accounting
Imports GARTARO.Common.CS
Imports GARTARO.CreditorRegistry
Imports GARTARO.Data
Imports GARTARO.Data.CS.CreditorClaim.Interfaces.DependencyInjection
Imports GARTARO.Data.CS.FedresursMessages
Imports GARTARO.Data.CS.ProcedureRegister
Imports GARTARO.Data.CS.ProcedureRegister.Model
Imports AMA.DataExchange
Imports GARTARO.Documents.Implement
Imports GARTARO.MonitoringProcedures.Evrono
Imports GARTARO.MonitoringProcedures.Core
Imports GARTARO.MonitoringProcedures.CreditorClaim
Imports GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure
Imports GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers
Imports GARTARO.MonitoringProcedures.KommersantMessages
Imports GARTARO.MonitoringProcedures.KommersantMessages.Controllers
Imports GARTARO.MonitoringProcedures.KommersantMessages.IoC
Imports GARTARO.MonitoringProcedures.KommersantMessages.Services
Imports GARTARO.MonitoringProcedures.Main
Imports GARTARO.MonitoringProcedures.ProcedureList
Imports GARTARO.MonitoringProcedures.ProcedureList.Controllers
Imports GARTARO.MonitoringProcedures.RETP
Imports GARTARO.MonitoringProcedures.RSKS
Imports GARTARO.MonitoringProcedures.Seed
Imports GARTARO.NameDeclension.Core
Imports GARTARO.NameDeclension.Core.Interfaces
Imports GARTARO.NameDeclension.Data
Imports GARTARO.PacketRequest.Core.Interfaces
Imports GARTARO.PacketRequest.Factory
Imports GARTARO.PacketRequest.Forms
Imports GARTARO.PacketRequest.Forms.Interfaces
Imports GARTARO.Settings
Imports GARTARO.Settings.Interfaces
Imports AMA.UIBase
Imports GARTARO.UserPermission
Imports GARTARO.UserPermission.Interfaces
Imports App.Analytics.History
Imports Interop.Datamart
Imports log4net
Imports ManagerProcedureForms
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.PacketRequest
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers


Namespace OBVEVO.UI
Partial Public Class UCProcedureSelector
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Shared logger; used only for the failures swallowed while building the RETP and EVRONO
    ''' monitoring tabs.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(UCProcedureSelector))

    ''' <summary>
    ''' Counts calls to Refresh so that the very first call never opens the registration form;
    ''' automatic opening is considered only from the second refresh on.
    ''' </summary>
    Private RefreshCount As Integer = 0
    ''' <summary>
    ''' Public so other code can reach the selector's state; it is Nothing until Init runs, and only
    ''' Refresh checks for that.
    ''' </summary>
    Public State As UCProcedureSelectorState
    ''' <summary>
    ''' One-shot flag: cleared the first time the registration form is opened automatically, so
    ''' later refreshes never reopen it.
    ''' </summary>
    Private AutoOpenRegisterForm As Boolean = True

    ' Типы, которые не могут быть выбраны с помощью ввода с клавиатуры (по нажатию Enter).
    Private ReadOnly ProhibitedToSelectTypes As Type() =
        {
            GetType(AllProceduresIsClosedItem),
            GetType(SearchEmptyProcedureItem)
        }

    ''' <summary>
    ''' Replaces any previous state with a fresh one and binds it, so the menu's bindings read the
    ''' new instance from then on.
    ''' </summary>
    Public Sub Init()
        State = New UCProcedureSelectorState
        Me.DataContext = State
    End Sub

    ''' <summary>
    ''' Always reloads the state; after the first call it may also start registration when the list
    ''' offers only the create-procedure item.
    ''' </summary>
    Public Sub Refresh()
        RefreshCount += 1
        If State IsNot Nothing Then
            State.Refresh()

            If RefreshCount > 1 And AutoOpenRegisterForm Then
                InitRegisterFormIfEmptyProcedureList()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens registration for the current manager only when the selected item is the
    ''' create-procedure placeholder and at least one manager record exists; the flag is cleared
    ''' before the call, so it fires at most once.
    ''' </summary>
    Private Sub InitRegisterFormIfEmptyProcedureList()
        If TypeOf State.CurrentProcedure Is CreateProcedureItem Then
            If BO.ManagerBO.GetAllCount(DB.g_Connection) <> 0 Then
                AutoOpenRegisterForm = False
                RegisterNewProcedure(WorkspaceState.CurrentManagerId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the Pro Plus mode creation is gated by a user permission and starts with an empty manager
    ''' id, which RegisterNewProcedure may replace with the user's own manager; in other modes the
    ''' current manager is used with no permission check. The click is marked handled on every path.
    ''' </summary>
    Private Sub NewProc_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim selectedFolder As Guid
        If OBVEVO.Common.Common.g_IsProPlus Then
            selectedFolder = Guid.Empty
            If PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AppCommands.ManagerProcedure.Create) Then
                RegisterNewProcedure(selectedFolder)
                e.Handled = True
            Else
                Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
                e.Handled = True
            End If
        Else
            selectedFolder = WorkspaceState.CurrentManagerId
            RegisterNewProcedure(selectedFolder)

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the registration wizard and its follow-ups. It stops early, without refreshing, in the
    ''' local-database mode or when no manager record exists; otherwise the procedure list refresh
    ''' at the end runs whatever the outcome.
    ''' </summary>
    Private Sub RegisterNewProcedure(ByVal managerId As Guid)
        If Settings.Instance.IsLocalDB Then
            Alert.Warning(Nothing, "Регистрация процедуры недоступна в автономном режиме. Для регистрации процедуры перейдите в основной режим.")
            Exit Sub
        End If

        If BO.ManagerBO.GetAll(Nothing).Manager.Count = 0 Then
            Alert.Info(Nothing, "Для регистрации процедуры необходимо указать данные арбитражного управляющего")
            Exit Sub
        End If

        ' An empty id (as sent in Pro Plus mode) is replaced by the user's linked manager, if the
        ' user has one; otherwise it stays empty.
        If managerId = Guid.Empty AndAlso WorkspaceState.CurrentUser.ManagerId <> Guid.Empty Then
            managerId = WorkspaceState.CurrentUser.ManagerId
        End If

        Dim processor = New ProcedureRegistrar(managerId, WorkspaceState.CurrentUser.Id)
        Dim registerResult As TempRecordsContainer = processor.RunRegistration()

        ' On a finished registration the new debtor and procedure are loaded by the ids the
        ' registrar returned, and the first row of each feeds the finish dialog.
        If registerResult.IsRegisterFinished Then
            CType(AMABaseController.Instance, MainController).ShowActionSection()
            CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
            Dim selectedDeptor As DeptorDS = BO.DeptorBO.GetById(registerResult.DebtorId)
            Dim selectedProcedure As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(registerResult.ManProcId)
            Dim postRegisterForm = New ProcedureFinishForm(selectedDeptor.Deptor(0).name,
                                                           selectedProcedure.ManagerProcedure(0).procedure_id)

            postRegisterForm.ShowDialog()

            ' Both branches switch to the new procedure; only a dialog closed with OK also runs
            ' the action chosen in it.
            If postRegisterForm.DialogResult <> DialogResult.OK Then
                CType(AMABaseController.Instance, MainController).SwitchToProcedure(selectedProcedure.ManagerProcedure(0).manproc_id)
            Else
                CType(AMABaseController.Instance, MainController).SwitchToProcedure(selectedProcedure.ManagerProcedure(0).manproc_id)

                ' PendingAction is matched as a plain string; a value not listed here runs no
                ' follow-up.
                Select Case postRegisterForm.PendingAction
                    Case "ShowDebtorProperty"
                        Dim f3 = New DebtorForm(selectedProcedure.ManagerProcedure(0).manproc_id)
                        f3.ShowDialog()
                    Case "ShowPacketGenerate"
                        Dim currentViewForm As Form = Nothing
                        If AMABaseController.Instance.View IsNot Nothing Then
                            currentViewForm = TryCast(AMABaseController.Instance.View, Form)
                        End If

                        ' The packet request path depends on whether the procedure kind is one for
                        ' a natural person.
                        Dim itemIsFody = OBVEVO.Data.DBCommon.ProcedureForPhysical(selectedProcedure.ManagerProcedure(0).procedure_id)

                        ' For such procedures, unless the setting forces the older form, the union
                        ' packet request form is built through a bridge that carries the
                        ' procedure's manager, debtor, procedure ids and the owning window.
                        If itemIsFody AndAlso Not Settings.Instance.UseOldPacketRequest Then
                            Dim packetRequestBridge = New PacketRequestBridge(selectedProcedure.ManagerProcedure(0).manager_id,
                                                                              selectedProcedure.ManagerProcedure(0).deptor_id,
                                                                              selectedProcedure.ManagerProcedure(0).manproc_id,
                                                                              selectedProcedure.ManagerProcedure(0).procedure_id,
                                                                              currentViewForm)
                            Dim packetRequestExternal As UnionPacketRequestExternal = PacketRequestFactory.ExternalFactory.BuildUnionPacketRequestExternal(DB.g_Connection, packetRequestBridge, Nothing, False)

                            Using form = New UnionPacketRequestForm(packetRequestExternal, PathHelper.FormsPath, PacketRequestKind.KO)
                                ' The bridge is told about the dialog itself so its own windows
                                ' can be parented to it while it is open.
                                packetRequestBridge.SetOwnerWindow(form)
                                form.ShowDialog(currentViewForm)
                            End Using
                        Else
                            ' Older path: documents chosen in the packet request form are then
                            ' selected in the main content grid.
                            Dim selectedBankCardNums As String() = Nothing
                            Dim fm = New PacketRequestForm(selectedProcedure.ManagerProcedure(0).manproc_id, PartyKind.Debtor, Nothing)
                            If fm.ShowDialog(currentViewForm) = DialogResult.OK Then
                                selectedBankCardNums = fm.SelectedDocuments
                                If selectedBankCardNums IsNot Nothing AndAlso selectedBankCardNums.Length > 0 Then
                                    SelectMailOut(selectedBankCardNums)
                                End If
                            End If
                        End If
                    Case "ShowProcedureProperty"
                        Dim frmDeptor = New ManagerProcedureForm(selectedProcedure.ManagerProcedure(0).manproc_id, CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                        frmDeptor.ShowDialog(AMABaseController.Instance.View)
                    ' Prepares a Fedresurs message with an empty id and records a Datamart
                    ' statistic tied to registration.
                    Case "PrepareFedresursMessage"
                        Dim ctr As MainController = CType(AMABaseController.Instance, MainController)
                        ctr.PrepareFedresursMessage("Завершение регистрации процедуры", Guid.Empty, Nothing, Nothing)
                        ctr.DoSendStatisticToDatamart(DMStatisticSections.RegisterProcedureElrolorMessageFromRegisterProcedure, Nothing)
                End Select

            End If
        Else
            ' The registrar can ask for the older procedure form, which is opened for the current
            ' manager with empty debtor and procedure ids.
            If registerResult.IsUseOldForm Then
                Dim frmDeptor = New ManagerProcedureForm(WorkspaceState.CurrentManagerId, Guid.Empty, Guid.Empty)
                frmDeptor.ShowDialog(AMABaseController.Instance.View)
            End If
        End If

        CType(AMABaseController.Instance, MainController).DoCommand("RefreshProcedureList")
    End Sub

    ''' <summary>
    ''' Replaces the main grid's selection with the rows whose "_mail_no" cell text equals one of
    ''' the given numbers. Each element is read as a String; a number with no matching row is
    ''' skipped, and only the first matching row per number is selected.
    ''' </summary>
    Private Sub SelectMailOut(ByVal _bankCardNums As Object())
        Dim grid As Xceed.Grid.GridControl = CType(AMABaseController.Instance, MainController).AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()
        For Each regNumber As String In _bankCardNums
            Dim row As Xceed.Grid.DataRow = (From assport In grid.DataRows.Cast(Of Xceed.Grid.DataRow)()
                                            Where assport.Cells("_mail_no").Value.ToString() = regNumber).FirstOrDefault
            If row IsNot Nothing Then
                grid.SelectedRows.Add(row)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Flips the persisted show-closed setting and reloads the procedure list so it includes or
    ''' hides closed procedures at once.
    ''' </summary>
    Private Sub ShowClosed_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Settings.Instance.AManagerProcedureShowClosed = Not Settings.Instance.AManagerProcedureShowClosed

        State.InitProcedures()

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Reports whether the list has a visible vertical scroll bar, so the state can decide whether
    ''' the search field is shown; a list that fits on screen does not get it.
    ''' </summary>
    Private Sub svContent_ScrollChanged(ByVal sender As Object, ByVal e As ScrollChangedEventArgs)

        Dim sw = CType(sender, ScrollViewer)
        State.UpdateSearchVisible(sw.ComputedVerticalScrollBarVisibility = Windows.Visibility.Visible)
    End Sub

    ''' <summary>
    ''' Prints the list held by the main form, then records the action both in Google Analytics and
    ''' in Datamart statistics.
    ''' </summary>
    Private Sub Print_Click(sender As Object, e As RoutedEventArgs)
        ' Печать списка Процедур АУ
        Dim appBase As MainController = CType(AMABaseController.Instance, MainController)
        ReportBO.PrintManagerProcedureList(appBase.AMAState.MainForm.ProceduresList)
        GoogleAnalytics.Instance.SendAction("Процедура", "Печать списка процедур", "Таблица Excel")
        appBase.DoSendStatisticToDatamart(DMStatisticSections.UCProcedureSelectorPrintProcedures, Nothing)
    End Sub

    ''' <summary>
    ''' The debtor list follows the same show-closed setting as the menu: all debtors when closed
    ''' procedures are shown, only open ones otherwise.
    ''' </summary>
    Private Sub PrintDebtor_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If Settings.Instance.AManagerProcedureShowClosed Then
            ReportBO.PrintDeptorList(BO.DeptorBO.GetAll(True, Nothing))
        Else
            ReportBO.PrintDeptorList(BO.DeptorBO.GetOpened())
        End If
    End Sub

#Region " Работа с клавиатурой "


    ''' <summary>
    ''' The menu and its main item are focused first, so the toggled submenu opens with keyboard
    ''' focus inside the menu.
    ''' </summary>
    Public Sub ToggleProceduresMenu()
        _menuProcs.Focus()
        _menuMainItem.Focus()
        _menuMainItem.IsSubmenuOpen = Not _menuMainItem.IsSubmenuOpen
    End Sub

    ''' <summary>
    ''' Only a visible search box is focused; its text is selected so typing replaces the previous
    ''' query.
    ''' </summary>
    Private Sub FocusAndSelectTextSearch()
        Dim searchControl As TextBox = GetSearchControl()
        If searchControl IsNot Nothing AndAlso searchControl.Visibility = Windows.Visibility.Visible Then
            searchControl.SelectAll()
            searchControl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the search control by name inside the menu item's template; returns Nothing when
    ''' the template has no such element, for example before it is applied.
    ''' </summary>
    Private Function GetSearchControl() As TextBox
        Dim searchControl As TextBox = Nothing
        Dim searchBox = _menuMainItem.Template.FindName("txtSearch", _menuMainItem)
        If searchBox IsNot Nothing Then
            searchControl = TryCast(searchBox, UCProcMenuSearch).txtSearch
        End If
        Return searchControl
    End Function

    ''' <summary>
    ''' Returns the items panel of the menu template, or Nothing if it is missing or of another
    ''' type.
    ''' </summary>
    Private Function GetProcedureListControl() As VirtualizingStackPanel
        Return TryCast(_menuMainItem.Template.FindName("ProcedureList", _menuMainItem), VirtualizingStackPanel)
    End Function

    ''' <summary>
    ''' On each opening the list height is fitted to the current screen before focus goes to the
    ''' search box.
    ''' </summary>
    Private Sub ProceduresPopup_Opened(sender As Object, e As EventArgs)
        SetProcedureListHeightByScale()
        FocusAndSelectTextSearch()
    End Sub

    ''' <summary>
    ''' Caps the list's height at 60% of the height of the screen under the cursor. The screen
    ''' height is in device pixels while MaxHeight is in device-independent units, so both are
    ''' compared after scaling by the DPI factor. Example: a 1080-pixel screen gives a 648-pixel
    ''' limit; at scale 1.5 a MaxHeight of 600 is 900 pixels, so it becomes 648 / 1.5 = 432. The
    ''' height is only ever lowered, never raised.
    ''' </summary>
    Private Sub SetProcedureListHeightByScale()
        ' Получаем экран, на котором находится курсор
        Dim currentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromPoint(System.Windows.Forms.Cursor.Position)

        ' Получаем высоту экрана
        Dim screenHeight As Integer = currentScreen.Bounds.Height

        Dim source As PresentationSource = PresentationSource.FromVisual(Me)

        If source IsNot Nothing Then
            ' Получаем DPI масштабирование
            Dim dpiScaleFactor As Double = source.CompositionTarget.TransformToDevice.M11
            Dim svContent = TryCast(_menuMainItem.Template.FindName("svContent", _menuMainItem), ScrollViewer)

            ' Проверяем, что svContent не равен Nothing
            If svContent IsNot Nothing Then
                ' Учитываем DPI масштабирование
                If svContent.MaxHeight * dpiScaleFactor > (screenHeight * 0.6) Then
                    svContent.MaxHeight = (screenHeight * 0.6) / dpiScaleFactor
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A mouse click on a list item takes keyboard focus away from the search box.
    ''' </summary>
    Private Sub VirtualizingStackPanel_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs)
        ClearTextSearchFocus()
    End Sub

    ''' <summary>
    ''' Disabling the focused box drops its keyboard focus; the original IsEnabled and IsTabStop
    ''' values are then restored, so the box keeps its settings but no longer holds focus.
    ''' </summary>
    Private Sub ClearTextSearchFocus()
        Dim searchControl As TextBox = GetSearchControl()
        If searchControl IsNot Nothing AndAlso searchControl.Visibility = Windows.Visibility.Visible Then
            Dim isEnabled = searchControl.IsEnabled
            Dim isTabStop = searchControl.IsTabStop
            searchControl.IsEnabled = False
            searchControl.IsTabStop = False
            searchControl.IsEnabled = isEnabled
            searchControl.IsTabStop = isTabStop
        End If
    End Sub

    ''' <summary>
    ''' Handling the request stops the scroll viewer from jumping to an item when it gets focus or
    ''' is clicked, so the list keeps its scroll position.
    ''' </summary>
    Private Sub VirtualizingStackPanel_RequestBringIntoView(sender As Object, e As RequestBringIntoViewEventArgs)
        e.Handled = True
    End Sub

    Private Sub _menuMainItem_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        ' Если нажата комбинация клавиш ALT+ниже подчеркнутая буква, то проверяем фокус для контрола поиска
        ' - если фокус в нужном месте, то не даём обрабатывать нажатия на подчеркнутые
        ' символы, - иначе вводимые в поле буквы будут обрабатываться как ALT+панель главного меню
        If (e.KeyboardDevice.Modifiers = ModifierKeys.Alt) Then
            Dim searchControl As TextBox = GetSearchControl()
            If searchControl IsNot Nothing AndAlso searchControl.IsFocused Then
                e.Handled = True
                Exit Sub
            End If
        End If

        ' Keys handled below either return at once or fall through to the letter-and-digit check;
        ' only Down from the search box and Enter outside it are marked handled, the rest keep the
        ' menu's default processing.
        Select Case e.Key
            ' Focus goes to the search box, but the key is left unhandled.
            Case Key.Back ' BackSpace - переводит фокус на поле ввода
                Dim searchControl As TextBox = GetSearchControl()
                If searchControl IsNot Nothing AndAlso Not searchControl.IsFocused Then
                    searchControl.Focus()
                End If
                Exit Sub
            ' From the search box, Down jumps to the first list item; from anywhere else the
            ' menu's own navigation handles it.
            Case Key.Down
                Dim searchControl As TextBox = GetSearchControl()
                If (searchControl IsNot Nothing AndAlso searchControl.IsFocused) Then
                    ' Вниз переводим фокус на первый элемент списка из полей поиска
                    FocusFirstProcedureItem()
                    e.Handled = True
                    Exit Sub
                End If
                Exit Sub
            ' Inside the search box Enter is left to the box; elsewhere it selects the highlighted
            ' procedure.
            Case Key.Enter ' выбор текущего элемента из списка
                Dim searchControl As TextBox = GetSearchControl()
                If searchControl Is Nothing OrElse Not searchControl.IsFocused Then
                    ' Если фокус не в поле поиска, то при нажатии Enter выбираем текущую Процедуру из списка
                    SelectProcedureByKeyboard()
                    e.Handled = True
                    Exit Sub
                End If
                Exit Sub
            Case Key.Escape, Key.Left, Key.Up, Key.Right
                Exit Sub
        End Select

        ' Letters, top-row digits and keypad digits move focus to the search box without marking
        ' the key handled, so typing can start from anywhere in the list.
        If (e.Key >= Key.A AndAlso e.Key <= Key.Z) OrElse
           (e.Key >= Key.D0 AndAlso e.Key <= Key.D9) OrElse
           (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9) Then

            ' При вводе текста (букв или цифр) переводим фокус в поле поиска (с последующим продолжением ввода)
            Dim searchControl As TextBox = GetSearchControl()
            If searchControl IsNot Nothing AndAlso Not searchControl.IsFocused Then
                searchControl.Focus()
            End If
            Return
        End If

    End Sub

    ''' <summary>
    ''' Focuses the first child of the panel; since the panel virtualizes, this is the first item it
    ''' has created.
    ''' </summary>
    Private Sub FocusFirstProcedureItem()
        Dim listControl = GetProcedureListControl()
        If listControl IsNot Nothing AndAlso listControl.Children IsNot Nothing AndAlso listControl.Children.Count > 0 Then
            listControl.Children(0).Focus()
        End If
    End Sub

    ''' <summary>
    ''' Only the first list entry is checked for the placeholder types; if it is one, Enter does
    ''' nothing. Otherwise the first highlighted menu item is taken, and nothing happens if it is
    ''' already the current procedure. Its procedure is loaded by id: when found, the main
    ''' controller selects it by its manager, debtor and procedure ids; when not found, it is called
    ''' with empty ids. Either way the menu closes.
    ''' </summary>
    Private Sub SelectProcedureByKeyboard()
        ' Проверяем, что в списке не находится "особых" Процедур отбора, для которых нет функциональности выбора по нажатию кнопок
        '  - AllProceduresIsClosedItem, SearchEmptyProcedureItem
        If State.Procedures.Count > 0 Then
            Dim firstProcedureType = State.Procedures(0).GetType()
            If ProhibitedToSelectTypes.Contains(firstProcedureType) Then
                Return
            End If
        End If

        Dim listControl = GetProcedureListControl()
        If listControl IsNot Nothing AndAlso listControl.Children IsNot Nothing Then
            For Each child In listControl.Children
                If TypeOf child Is MenuItem Then
                    Dim item As MenuItem = DirectCast(child, MenuItem)
                    If item.IsHighlighted Then
                        Dim currentItem As ProcedureItem = TryCast(item.DataContext, ProcedureItem)
                        If currentItem IsNot Nothing Then
                            If Not currentItem.IsCurrent Then ' Если данная Процедура не является активной
                                Dim appBase As MainController = CType(AMABaseController.Instance, MainController)
                                Dim Proc As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(currentItem.Id)
                                If Proc.ManagerProcedure.Count > 0 Then
                                    Dim rowProc = Proc.ManagerProcedure(0)
                                    appBase.SelectManagerProcedure(rowProc.manager_id, rowProc.deptor_id, rowProc.procedure_id, Nothing)
                                    _menuMainItem.IsSubmenuOpen = False
                                    Exit For
                                Else
                                    appBase.SelectManagerProcedure(Guid.Empty, Guid.Empty, Guid.Empty, Nothing)
                                    _menuMainItem.IsSubmenuOpen = False
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region " Клик по кнопкам  Мониторинга Процедур "

    ''' <summary>
    ''' Each of these handlers sends a named command to the base controller and then reports the
    ''' button text to Google Analytics.
    ''' </summary>
    Private Sub btnRegPetition_Click(sender As Object, e As RoutedEventArgs)
        AMABaseController.Instance.DoCommand("OpenDatamartRegPetition")
        SendStatisticToGoogleAnalytics("Зарегистрировать согласие на назначение АУ")
    End Sub

    Private Sub btnOpenConsents_Click(sender As Object, e As RoutedEventArgs)
        AMABaseController.Instance.DoCommand("OpenDatamartConsents")
        SendStatisticToGoogleAnalytics("Согласия на Витрине данных")
    End Sub

    ''' <summary>
    ''' The Datamart statistic is sent only when the base controller is a MainController.
    ''' </summary>
    Private Sub btnOpenMonitoringProcedures_Click(sender As Object, e As RoutedEventArgs)
        Dim appBase As MainController = TryCast(AMABaseController.Instance, MainController)
        If appBase IsNot Nothing Then
            appBase.DoSendStatisticToDatamart(DMStatisticSections.OpenMonitoringProcedures, Nothing)
        End If

        ' Tabs appear in the order added: procedure list, EFRSB, Kommersant, then optional
        ' KommersPub, creditor claims, then optional EVRONO and RETP.
        Dim tabs As IList(Of ITabInfo) = New List(Of ITabInfo)
        ' The procedure list tab is kept in a variable because, after the dialog closes, it holds
        ' the procedure the user chose there.
        Dim procedureListTab As ProcedureListTabExternal = GetProcedureListTab()
        Dim kommersantMessagesTab As KommersantMessagesTabExternal = GetKommersantMessagesTab()

        tabs.Add(procedureListTab)
        tabs.Add(GetEfrsbIntroductionOfTheProcedureTab())
        tabs.Add(kommersantMessagesTab)
        If CommonSettings.AMASettings.IsShowRSKS Then
            Dim kommersPubTab As KommersPubTabExternal = GetKommersPubTab()

            tabs.Add(kommersPubTab)
        End If

        tabs.Add(GetCreditorClaimTab)
        Dim evronoTab = GetEvronoTab()
        If evronoTab IsNot Nothing Then
            tabs.Add(evronoTab)
        End If

        ' The RETP tab is optional: if its assembly or types cannot be loaded, the error is logged
        ' and the dialog opens without that tab.
        If CommonSettings.AMASettings.IsShowRETPInMonitoring Then
            Try
                tabs.Add(GetRetpManUiTab())
            Catch ex As FileNotFoundException
                ' Обрабатываем случай, когда файл не найден
                _log.Error("File Not Found: Не удалось загрузить вкладку торгов RETP", ex)
            Catch ex As FileLoadException
                ' Обрабатываем случай, когда файл найден, но не удалось загрузить
                _log.Error("File Load Exception: Не удалось загрузить вкладку торгов RETP", ex)
            Catch ex As TypeLoadException
                ' Обрабатываем случай, когда тип в файле не может быть загружен (неправильный тип)
                _log.Error("Type Load Exception: Не удалось загрузить вкладку торгов RETP", ex)
            End Try
        End If

        Dim bridge = New MonitoringProceduresBridge()
        Dim controller As IMonitoringProceduresController = New MonitoringProceduresController(bridge, tabs)
        ' The monitoring page is an HTML file in the forms folder, passed to the form as a file
        ' URI.
        Dim pageUrl As String = New Uri(Path.Combine(PathHelper.FormsPath, "monitoring_procedures.index.html")).ToString()
        Dim formMonitoringProcedures As FormMonitoringProcedures = New FormMonitoringProcedures(controller, pageUrl)
        Dim currentView As MainController = TryCast(AMABaseController.Instance, MainController)

        Dim currentViewForm As Form = Nothing
        If currentView IsNot Nothing Then
            currentViewForm = currentView.AMAState.MainForm
        End If

        ' The form is disposed as soon as the modal dialog closes.
        Using formMonitoringProcedures
            formMonitoringProcedures.ShowDialog(currentViewForm)
        End Using

        ' A procedure picked in the list tab becomes the current one after the dialog closes;
        ' without a MainController there is no view to switch.
        If procedureListTab.SelectedManprocId.HasValue Then
            currentView.SwitchToProcedure(procedureListTab.SelectedManprocId.Value)
        End If
    End Sub

    ''' <summary>
    ''' Each tab factory pairs a controller or bridge with its HTML page under the forms folder,
    ''' where the tab has one.
    ''' </summary>
    Private Function GetProcedureListTab() As ProcedureListTabExternal
        Dim controller As IProcedureListController = New ProcedureListController(New ProcedureListBridge())
        Dim formPath As String = Path.Combine(PathHelper.FormsPath, "MonitoringProcedures\tabs\proceduresListTab.index.html")
        Return New ProcedureListTabExternal(controller, formPath)
    End Function

    Private Function GetKommersantMessagesTab() As KommersantMessagesTabExternal
        ' One person-name decliner is shared by the message service and the controller, while the
        ' controller and the provider each get their own KommersantMessageBridge.
        Dim personDeclension As IDecliner(Of Declension(Of String)) = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(DB.g_Connection))
        Dim controller As IKommersantMessagesController =
            New KommersantMessagesController(New KommersantMessageBridge(),
                                             New KommersantMessageProvider(New KommersantMessageBridge(),
                                                                           New SubmitionMessageService(personDeclension)),
                                             New ApplicationGenerationService,
                                             personDeclension)


        Dim formPath As String = Path.Combine(PathHelper.FormsPath, "MonitoringProcedures\tabs\kommersantMessagesTab.index.html")
        Return New KommersantMessagesTabExternal(controller, formPath)

    End Function

    Private Function GetCreditorClaimTab() As CreditorClaimTabExternal
        Dim bridge = New CreditorClaimTabBridge
        Return New CreditorClaimTabExternal(bridge)
    End Function

    Private Function GetEfrsbIntroductionOfTheProcedureTab() As IntroductionOfTheProcedureTabExternal
        Dim bridge As IBridgeIntroductionOfTheProcedureTab = New ProcedureTabBridge()
        Return New IntroductionOfTheProcedureTabExternal(bridge)
    End Function

    ''' <summary>
    ''' Builds the tab from the current manager's INN and the current license id: the id stays
    ''' Nothing when there is no license and becomes an empty string when the license has none. The
    ''' current manager must have a record, since its first row is read.
    ''' </summary>
    Private Function GetKommersPubTab() As KommersPubTabExternal
        Dim bridge = New KommersPubBridge
        Dim personDeclension As IDecliner(Of Declension(Of String)) = DeclinerFactory.CreateForString(DeclensionDAOFactory.CreateForPerson(DB.g_Connection))

        Dim _manager As ManagerDS.ManagerRow = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)
        Dim _licenseId As String = Nothing
        If (LicenseManager2.CurrentLicense IsNot Nothing) Then
            _licenseId = LicenseManager2.CurrentLicense.license_id
            If (_licenseId Is Nothing) Then
                _licenseId = String.Empty
            End If
        End If

        Dim kommersantMessagesBridge = New KommersantMessageBridge
        Return New KommersPubTabExternal(_licenseId,
                                         _manager.inn,
                                         Settings.Instance.RSKSKommersPubLink,
                                         kommersantMessagesBridge,
                                         bridge,
                                         New KommersantMessageProvider(kommersantMessagesBridge,
                                                                       New SubmitionMessageService(personDeclension)),
                                         DB.g_Connection)
    End Function

    Private Function GetEvronoTab() As ITabInfo
        ' Unlike RETP, any exception while building the EVRONO tab is logged and the tab is
        ' omitted.
        If Not Settings.Instance.EVRONO Then
            Return Nothing
        End If

        Try
            Dim bridge = New EvronoSessionBridge
            ' The tab is built only when the EVRONO setting is on; a Nothing result tells the
            ' caller to leave the tab out.
            Return New EvronoTabExternal(bridge)
        Catch ex As Exception
            _log.Error("Мониторинг процедур - вкладка АБЭДО не будет показана.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' All RETP types are referenced only inside this method, so a missing or unloadable assembly
    ''' surfaces as an exception at its call in btnOpenMonitoringProcedures_Click, where it is
    ''' caught. The license id follows the same Nothing-or-empty rule as in GetKommersPubTab, and
    ''' the Datamart statistic is sent before the tab object is created.
    ''' </summary>
    Private Function GetRetpManUiTab() As ITabInfo
        ' Создание моста (bridge) для RetpManUiTab
        Dim bridge As IRetpManUiBridge = New RetpManUiBridge()

        ' Получение информации об управляющем
        Dim manager As ManagerDS.ManagerRow = BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId).Manager(0)

        ' Получение лицензии
        Dim licenseId As String = Nothing
        If LicenseManager2.CurrentLicense IsNot Nothing Then
            licenseId = LicenseManager2.CurrentLicense.license_id
            If licenseId Is Nothing Then
                licenseId = String.Empty
            End If
        End If

        ' Отправка статистики в Datamart
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenRETP, Nothing)

        ' Создание и возврат объекта RetpManUiTabExternal
        Return New RetpManUiTabExternal(licenseId,
                                        manager.inn,
                                        Settings.Instance.RetpManUiLink,
                                        bridge,
                                        DB.g_Connection)
    End Function


    ''' <summary>
    ''' Sends one Google Analytics action under a fixed category, using the given text as both the
    ''' action and its label.
    ''' </summary>
    Private Sub SendStatisticToGoogleAnalytics(reditorClaim As String)
        Dim analytics As GoogleAnalytics = GoogleAnalytics.Instance()
        analytics.SendAction("Модуль назначения", reditorClaim, reditorClaim)

    End Sub
#End Region

End Class
End Namespace
