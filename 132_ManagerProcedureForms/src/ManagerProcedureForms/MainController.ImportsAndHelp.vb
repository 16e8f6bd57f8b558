' Handles the import, help, folder, calendar and external-link commands of the main controller for
' the currently open procedure. Most import and data commands follow one path: an
' edition-dependent permission gate, a modal form or importer, a usage statistic through
' DoSendStatisticToDatamart, and finally DoCommand("Refresh") so the views reload the changed
' data. Shared context comes from AMAState (current procedure, debtor and main form) and
' WorkspaceState (current user and manager). The preview application and database versions used by
' procedure import are computed once and cached in a shared field.
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.LivingWage.Forms
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.UserPermission
Imports gartaro.datamart
Imports App.Analytics.CardIndex.A.Forms
Imports App.Analytics.History
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports Common = OBVEVO.Common
Imports OBVEVO.Common.CS.Sys
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Interop
Imports OBVEVO.UIBase
Imports System.IO

Namespace ManagerProcedureForms
Partial Public Class MainController
    Inherits AMABaseController
    Implements IDatamartSender

    ''' <summary>
    ''' Checks whether the chosen message type is allowed for the current procedure, asks for
    ''' confirmation if it is not, then records a statistic and hands the message off to the Elrolor
    ''' controller. Example: for type "a" with a given decision id, the actual list must contain "a"
    ''' and the actual_decision_type list must contain that id; if either is missing the user sees
    ''' the warning and must press the right-hand button to go on.
    ''' </summary>
    Public Sub ValidateAndSendMessage(messageType As Efrsb_message_type, decisionType As Efrsb_decision_type)
        ' Permission gate: only in the pro-plus edition must the user have the
        ' CommonEmployer.Create operation in the current project group; other editions skip the
        ' check entirely. A refused user gets a warning and nothing else runs.
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        Dim typeSettings = BuildMessageTypeSettings(AMAState.ProcedureID)
        Dim checkList As Boolean
        Dim messageTitle As String
        ' Only type "a" also depends on the decision type, so only its title carries the decision
        ' text.
        If messageType.db_value = "a" Then
            checkList = typeSettings.actual.Contains(messageType.db_value) AndAlso typeSettings.actual_decision_type.Contains(decisionType.id)
            messageTitle = messageType.Readable & ": " & decisionType.text
        Else
            checkList = typeSettings.actual.Contains(messageType.db_value)
            messageTitle = messageType.Readable
        End If
        Dim confirmText As String = "Обращаем ваше внимание, что выбранный тип сообщения ""{0}"" не предусмотрен для процедуры ""{1}"". Пожалуйста убедитесь в правильности выбранного типа сообщения и при необходимости измените его."
        ' Any result other than RightButton, including closing the dialog, abandons sending.
        If Not checkList Then
            Dim confirmDialog = New FormCustomDialog("Помощник арбитражного управляющего", String.Format(confirmText, messageTitle, typeSettings.CurrentProcedureName), "Перейти к подготовке сообщения", "Отмена", SystemIcons.Information, 530)
            confirmDialog.ShowDialog()
            If confirmDialog.CustomDialogResult <> FormCustomDialog.CustomDialogResults.RightButton Then
                Exit Sub
            End If
        End If

        Me.DoSendStatisticToDatamart(DMStatisticSections.EfrsbSendNotImplementedMessage, Nothing)
        ' A missing decision type is passed as an empty string, and the form's message type code
        ' is translated into the controller's own message type.
        OBVEVO.Interop.Elrolor.DoElrolorUnimplementedMessage(AMAState.MainForm, AMAState.ManProcId, Global.Interop.Elrolor.Controller.ControllerEFRSB.GetMessageTypeFromForm(messageType.db_value), If(decisionType Is Nothing, String.Empty, decisionType.id))
    End Sub

    ''' <summary>
    ''' The flag picks the section: True records sCreateEFRSBSONDocFL, False records
    ''' sCreateEFRSBSZFDocFL.
    ''' </summary>
    Private Sub SendSonDocStatistic(sonDoc As Boolean)
        If (sonDoc) Then
            DoSendStatisticToDatamart(DMStatisticSections.sCreateEFRSBSONDocFL, Nothing)
        Else
            DoSendStatisticToDatamart(DMStatisticSections.sCreateEFRSBSZFDocFL, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs an inventory import chosen in ImportAssetsForm, shows progress while it runs, then
    ''' shows the resulting log and refreshes. Cancelling the selection form skips all of it.
    ''' </summary>
    Public Sub ImportInventoryFile()
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        Dim formImport = New ImportAssetsForm(AMAState.ManProcId)
        If formImport.ShowDialog(AMAState.View) <> DialogResult.Cancel Then

            ' The selections are read before the form is hidden and disposed, because they are
            ' needed after it closes.
            Dim fileName As String = formImport.SelectFileName
            Dim typeKM As GALRIRIX.KmImport.typeKM = formImport.TypeKmForImport
            Dim selectItemAssistantGroup As ItemGroupDS.ItemGroupRow = formImport.SelectItemAssistantGroup

            formImport.Hide()
            formImport.Dispose()

            Dim mainDBImport = New ImportController(AMAState.ManProcId)

            Try
                ' StartImport may already finish on its own; ProcArgs.State tells whether anything
                ' is still running.
                mainDBImport.StartImport(fileName, typeKM, selectItemAssistantGroup)

                ' The progress form appears only when the import has not already reached EndProcess.
                If Not mainDBImport.ProcArgs.State = State.EndProcess Then
                    Dim formProgress = New FormProgress("Импорт данных инвентаризации.", mainDBImport)
                    formProgress.ShowDialog()
                    formProgress.Dispose()
                End If
            Finally
                ' The import controller is disposed even if the import or progress form throws;
                ' its LogFileName is still read afterwards to open the log.
                mainDBImport.Dispose()
            End Try
            Dim viewFormLog = New FormViewLog("Импорт конкурсной массы из 1С.Предприятие", mainDBImport.LogFileName, True)
            viewFormLog.ShowDialog(AMAState.View)
            DoCommand("Refresh")
        End If

    End Sub

    ''' <summary>
    ''' Imports creditors from a spreadsheet after a license check on the procedure.
    ''' </summary>
    Public Sub ImportCreditors()
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        Dim procedureState As ValidationState = LicenseManager3.GetProcedureState(AMAState.ManProcId)
        ' A read-only procedure stops here with a dialog; a warning-state procedure only shows the
        ' configured warning and continues to the import.
        If procedureState = ValidationState.ReadOnlyState Then
            Call New ProcedureReadOnlyDialog().Show(AMAState.MainForm)
            Return
        ElseIf procedureState = ValidationState.WarningState Then
            Alert.Warning(AMAState.MainForm, Settings.Instance.ProcedureWarningOnlyMessage)
        End If
        Dim formImportCreditorsExcel = New FormCreditorImport
        If formImportCreditorsExcel.ShowDialog = DialogResult.OK Then
            Dim formViewLogIC As FormViewLog
            formViewLogIC = New FormViewLog("Импорт кредиторов из MS Excel", formImportCreditorsExcel.LogFileName, True)
            formViewLogIC.ShowDialog()
        End If
        ' Refresh runs whether or not the import form returned OK.
        DoCommand("Refresh")
    End Sub

    ''' <summary>
    ''' Two statistics bracket the import: ImportAccountTransactions is recorded as soon as the
    ''' importer is created, ImportIncomesOutcomesFromExcel only when Import does not return Cancel.
    ''' </summary>
    Private Sub ImportAccountTransactions2()
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        Dim sendToImportFromExcel = New ImportAccountTransactions(AMAState.MainForm)
        DoSendStatisticToDatamart(DMStatisticSections.ImportAccountTransactions, Nothing)
        If sendToImportFromExcel.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoSendStatisticToDatamart(DMStatisticSections.ImportIncomesOutcomesFromExcel, Nothing)
        DoCommand("Refresh")
    End Sub

    Private Sub ImportBankStatement()
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If

        ' Bank statements need at least one not-closed debtor account found by account group for
        ' this procedure; with zero the user gets instructions on creating one and the import
        ' never opens.
        If BO.DeptorAccountBO.GetNotClosedWithAppointByAccountGroupAndManprocId(AMAState.ManProcId).DeptorAccount.Count = 0 Then
            Alert.Warning(Nothing, "Для импорта банковских выписок необходимо создать счёт должника с назначением ""Основной"", ""Для задатков"" или ""Залоговый""." & vbCrLf & vbCrLf &
                          "Счёт можно создать на форме ""Свойства должника"", на вкладке ""Счета""." & vbCrLf & vbCrLf &
                          "Помимо этого необходимо наличие соответствующих учётных групп ""Основной"", ""Залоговый"", ""Задатки"".")
            Return
        End If

        ' The bridge is handed to the loading form together with the current user id, the
        ' procedure id and the shared connection.
        Dim bridge = New ContactLookupBridge()
        DoSendStatisticToDatamart(DMStatisticSections.ImportBankStatement, Nothing)
        Dim formLoading = New GARTARO.Data.CS.ImportBankStatement.Forms.FormLoadingBankStatement(Global.CreditorClaims.WorkspaceState.CurrentUser.Id, AMAState.ManProcId, DB.g_Connection, bridge)
        formLoading.StartPosition = FormStartPosition.CenterParent
        Dim screenName As String = "Импорт банковской выписки"
        Dim gaManager = New GoogleAnalytics
        gaManager.SendScreen(screenName)
        ' OK means operations were accepted, so a second statistic is recorded and views refresh;
        ' Retry switches to the BankExtractsOrders command; any other result does nothing further.
        Dim result As DialogResult = formLoading.ShowDialog(AMAState.MainForm)
        If result = DialogResult.OK Then
            DoSendStatisticToDatamart(DMStatisticSections.ImportBankStatementAcceptOperations, Nothing)
            DoCommand("Refresh")
        ElseIf result = DialogResult.Retry Then
            DoCommand("BankExtractsOrders")
        End If
    End Sub

    ''' <summary>
    ''' Same gate, import and refresh pattern as the other spreadsheet imports; a Cancel from Import
    ''' means nothing needs reloading.
    ''' </summary>
    Private Sub ImportContacts()
        Dim sendToImportContacts As ImportFromExcel
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        sendToImportContacts = New OBVEVO.Interop.ImportContacts(AMAState.MainForm)
        If sendToImportContacts.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoCommand("Refresh")
    End Sub

    Private Sub ImportObjectsKm()
        Dim sendToImportKM As ImportFromExcel
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        ' The statistic is sent through the shared Instance cast to MainController before the
        ' importer starts, so cancelled imports are counted too.
        DirectCast(Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ImportKMFromExcel, Nothing)
        sendToImportKM = New OBVEVO.Interop.ImportObjectsKM(AMAState.MainForm)
        If sendToImportKM.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoCommand("Refresh")
    End Sub

    Private Sub ImportNds()
        Dim sendToImportNDS As ImportFromExcel
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        ' Recorded before the import, so it counts attempts, not only completed imports.
        DirectCast(Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ImportNDSFromExcel, Nothing)
        sendToImportNDS = New OBVEVO.Interop.ImportNDS(AMAState.MainForm)
        If sendToImportNDS.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoCommand("Refresh")
    End Sub

    Private Sub ImportCash()
        Dim sendToImportCash As ImportFromExcel
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        ' Recorded before the import dialog opens, whatever it later returns.
        DirectCast(Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ImportCashFromExcel, Nothing)
        sendToImportCash = New OBVEVO.Interop.ImportCash(AMAState.MainForm)

        If sendToImportCash.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoCommand("Refresh")
    End Sub

    Private Sub ImportDeptorsDebt()
        Dim sendToImportDebts As ImportFromExcel
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        ' Recorded before the import dialog opens, whatever it later returns.
        DirectCast(Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ImportDebtorDebtFromExcel, Nothing)
        sendToImportDebts = New OBVEVO.Interop.ImportDeptorsDebt(AMAState.MainForm)
        If sendToImportDebts.Import(AMAState.ManProcId) = DialogResult.Cancel Then
            Return
        End If
        DoCommand("Refresh")
    End Sub

    Private Sub DoNothing()

    End Sub

    ''' <summary>
    ''' Opens the procedure import form for the current manager and, when the import finishes,
    ''' selects the imported procedure and saves it to the server. If no manager is set and exactly
    ''' one exists, that one becomes current; if the manager lookup then returns no rows, no form is
    ''' shown.
    ''' </summary>
    Public Sub ImportProcedure()
        If Common.g_IsProPlus Then
            Dim controlHandle As IWin32Window = Nothing
            If Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(controlHandle, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        End If
        Dim manager As ManagerDS
        If Global.CreditorClaims.WorkspaceState.CurrentManagerId = Guid.Empty AndAlso BO.ManagerBO.GetAll(Nothing).Manager.Count = 1 Then
            Global.CreditorClaims.WorkspaceState.CurrentManagerId = BO.ManagerBO.GetAll(Nothing).Manager(0).manager_id
        End If
        manager = BO.ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId)
        If manager.Manager.Count > 0 Then
            ' Name order is last, first, middle, separated by single spaces.
            Dim managerName As String = String.Format("{0} {1} {2}", _
                                                     manager.Manager(0).lastname, _
                                                     manager.Manager(0).firstname, _
                                                     manager.Manager(0).middlename)
            Dim proxy As IFormImportProcedure
            Dim previewAppVersion As Version
            proxy = New ProcedureImportPresenter()
            ' Both preview versions come from the cached release chosen by
            ' GetPreviewVersionRelease.
            previewAppVersion = GetAppVersion()
            Dim previewDbVersion As Version
            previewDbVersion = GetDbVersion()
            Dim form As FormImportProcedure
            form = New FormImportProcedure( _
                AMAState.DebtorID, _
                Global.CreditorClaims.WorkspaceState.CurrentManagerId, _
                Global.CreditorClaims.WorkspaceState.DBMasterVersion.Version.ToString, _
                Global.CreditorClaims.WorkspaceState.CurrentUser, _
                managerName, _
                previewAppVersion, _
                previewDbVersion, _
                proxy _
                )
            form.ShowDialog()
            ' Each step is null-conditional, so a closed form without an import or result skips
            ' the whole block. Only EndProcess selects the imported procedure.
            Select Case form?.ImportProcedure?.ProcArgs?.State
                Case State.EndProcess
                    SelectManagerProcedure(form.ImportProcedure.GetManagerId, form.ImportProcedure.GetDebtorId, form.ImportProcedure.GetProcedureId, Nothing)
                    ' The procedure is selected in the UI first, then registered with the license
                    ' server using the imported manager and manager-procedure ids.
                    LicenseManager3.SaveProcedureToServer(form.ImportProcedure.GetManagerId, form.ImportProcedure.GetManProcId)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Computed on first access and kept in _previewVersionRelease afterwards. Releases whose
    ''' application version equals the running one are dropped, the rest are ordered newest first by
    ''' application then database version, and the first is skipped. Example: running 3.0 with
    ''' releases 3.0, 2.9, 2.8 leaves 2.9, 2.8, and the result is 2.8. With fewer than two remaining
    ''' releases First throws InvalidOperationException.
    ''' </summary>
    Private Shared ReadOnly Property GetPreviewVersionRelease As VersionRelease
        Get
            If _previewVersionRelease Is Nothing Then
                _previewVersionRelease = (From rel In Global.CreditorClaims.WorkspaceState.GetVersionReleases()
                     Where rel.APPVersion.Version <> WorkspaceState.APPVersion?.Version
                     Order By rel.APPVersion.Version Descending, rel.DBVersion.Version Descending
                     Skip 1
                     ).First
            End If
            Return _previewVersionRelease
        End Get
    End Property

    ''' <summary>
    ''' Both accessors read the same cached release, so the application and database versions always
    ''' belong to one release.
    ''' </summary>
    Private Shared Function GetAppVersion() As Version
        Return GetPreviewVersionRelease.APPVersion.Version
    End Function

    Private Shared Function GetDbVersion() As Version
        Return GetPreviewVersionRelease.DBVersion.Version
    End Function

    ''' <summary>
    ''' Opens the procedure's storage folder in Explorer and creates the folder if it is missing.
    ''' Nothing happens without a debtor name or when the current manager, procedure and debtor do
    ''' not resolve to a stored procedure.
    ''' </summary>
    Public Sub OpenProcedureFolder()
        If String.IsNullOrEmpty(AMAState.DebtorName) Then
            Return
        End If
        'проверяем существует ли такой должник
        If BO.ManagerProcedureBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID).ManagerProcedure.Count <= 0 Then
            Return
        End If
        Dim folderPath As String = BO.FileStorageBO.GetProcedureFolderPath(Global.CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ProcedureID, Nothing)
        If Not System.IO.Directory.Exists(folderPath) Then
            System.IO.Directory.CreateDirectory(folderPath)
        End If
        ' The path is quoted so that spaces in it reach Explorer as part of a single argument.
        System.Diagnostics.Process.Start("EXPLORER.EXE", "/e, """ & folderPath & """")
    End Sub

    ''' <summary>
    ''' Non-trial hosts get an info alert, a statistic and help topic 1001; trial hosts get the
    ''' activation form instead, which the Using block disposes after it closes.
    ''' </summary>
    Public Sub ShowNormativeBase()
        If Not Launcher.Host.IsTrial Then
            Alert.Info(AMAState.MainForm, "Внимание! Обновление нормативной базы прекращено в сентябре 2024 года.")
            Me.DoSendStatisticToDatamart(DMStatisticSections.NormativeDataClick, Nothing)
            HelpSystem.ShowHelp(1001)

        Else
            Dim formNormativeBase = New SupportActivationForm
            Using formNormativeBase
                formNormativeBase.Text = "Помощник арбитражного управляющего — Нормативная база"
                formNormativeBase.StartPosition = FormStartPosition.CenterParent
                formNormativeBase.ShowDialog(AMAState.MainForm)
            End Using
        End If

    End Sub

    Public Sub ShowWorkCalendar()
        ' The statistic is recorded before the calendar opens; the external calendar object is
        ' passed into the form's constructor.
        DoSendStatisticToDatamart(DMStatisticSections.OpenCalendar, Nothing)
        Dim workCalendarExternal As WorkCalendar.WorkCalendarExternal = New WorkCalendar.WorkCalendarExternal()

        Dim formWorkCalendar As WorkCalendar.Forms.FormWorkCalendar = New WorkCalendar.Forms.FormWorkCalendar(workCalendarExternal)
        formWorkCalendar.ShowDialog(AMAState.MainForm)
    End Sub

    ''' <summary>
    ''' Any failure to start the calculator is swallowed, so the command then silently does nothing.
    ''' </summary>
    Public Sub StartCalculator()
        Try
            Shell("calc.exe", AppWinStyle.MaximizedFocus)
        Catch

        End Try
    End Sub

    Public Sub ShowD8Dialog()
        Dim formLicenceManager = New LicenceManagerForm()
        formLicenceManager.ShowDialog()
    End Sub

    Public Sub ShowAdditionManager()
        Dim formManagerSearch = New ManagerSearchForm2(ManagerSearchForm2.SearchMode.AdditionManager, False)
        formManagerSearch.ShowDialog()
    End Sub

    Public Sub OpenDocumentation()
        NewsForm.BuildVotingLink()
        WinAPIWrapper.ShellExecute(NewsForm.BuildVotingLink())
    End Sub

    Public Sub ShowRegistryForm()
        ' Starts the updater with its configured update file path, owned by the main form.
        UpdateManager.GetInstance().StartUpdater(UpdateManager.GetInstance().UpdateFilePath, AMAState.MainForm)
    End Sub

    Public Sub ShowReportSettings()
        WindowManager.Instance.ShowDialogWindow()
    End Sub

    Public Sub ShowReportPreview()
        WindowManager.Instance.ShowMainWindow()
    End Sub

    Public Sub ShowProcedureInfo()
        Dim formAbout = New AboutForm()
        formAbout.ShowDialog(AMAState.MainForm)
    End Sub

    ''' <summary>
    ''' Same split as ShowNormativeBase, but non-trial hosts open the help table of contents without
    ''' the alert.
    ''' </summary>
    Public Sub ShowNormativeBaseOrHelp()
        If Not Launcher.Host.IsTrial Then
            Me.DoSendStatisticToDatamart(DMStatisticSections.NormativeDataClick, Nothing)
            HelpSystem.ShowHelp(HelpNavigator.TableOfContents)

        Else
            Dim formNormativeBase = New SupportActivationForm
            Using formNormativeBase
                formNormativeBase.Text = "Помощник арбитражного управляющего — Нормативная база"
                formNormativeBase.StartPosition = FormStartPosition.CenterParent
                formNormativeBase.ShowDialog(AMAState.MainForm)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The support address comes from settings and the subject is appended as a mailto query; shell
    ''' failures are reported in an error alert.
    ''' </summary>
    Public Sub SendSupportEmail()
        Try
            WinAPIWrapper.ShellExecute("mailto:" & Settings.Instance.SupportEmail & "?subject=[Помощник арбитражного управляющего]")
        Catch ex As Exception
            Alert.Error("Error", ex, Nothing)
        End Try
    End Sub

    Public Sub OpenLogFile()
        Try
            ' The log lives under the roaming application-data folder; a missing file produces a
            ' warning instead of opening an editor.
            Dim logPath As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\AMA"), "ama.log")
            If Not File.Exists(logPath) Then
                Alert.Warning(AMAState.MainForm, "Файл протокола отсутствует.")
            Else
                ' The path is quoted so Notepad receives it as one argument even when it contains
                ' spaces.
                Shell("notepad.exe " & ControlChars.Quote & logPath & ControlChars.Quote, AppWinStyle.NormalFocus)
            End If
        Catch ex As Exception
            Alert.Error("Error", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the instruction-page commands, so a failing shell launch becomes an error alert
    ''' rather than an unhandled exception.
    ''' </summary>
    Private Sub OpenUrl(url As String)
        Try
            WinAPIWrapper.ShellExecute(url)
        Catch ex As Exception
            Alert.Error("Ошибка отрытия url", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each OpenInstructionPage command maps to one InstructionUrlIds value that
    ''' InstructionUrlHelper turns into a URL.
    ''' </summary>
    Public Sub OpenInstructionPage25()
        OpenUrl(InstructionUrlHelper.GetUrl(InstructionUrlIds.inctrucrion_register))
    End Sub

    Public Sub OpenInstructionPage26()
        OpenUrl(InstructionUrlHelper.GetUrl(InstructionUrlIds.instraction_add_fin_oper))
    End Sub

    Public Sub OpenInstructionPage24()
        OpenUrl(InstructionUrlHelper.GetUrl(InstructionUrlIds.reports_thing))
    End Sub

    Public Sub OpenInstructionPage23()
        OpenUrl(InstructionUrlHelper.GetUrl(InstructionUrlIds.bank_extracte))
    End Sub

    Public Sub OpenInstructionPage21()
        OpenUrl(InstructionUrlHelper.GetUrl(InstructionUrlIds.efrsb))
    End Sub

    Public Sub ShowReferenceDialog()
        Dim formReference = New ActionLogForm()
        formReference.ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs only with a procedure selected. On OK the views refresh and the procedure's documents
    ''' archive is sent through MailInController.
    ''' </summary>
    Public Sub OpenAccountForm()
        Dim manProcId As Guid = AMAState.ManProcId
        If Not manProcId.Equals(Guid.Empty) Then
            Dim formMailOut = New MailOutProps.MailOutPropsForm(AMAState.ManProcId, Guid.Empty, Global.CreditorClaims.WorkspaceState.CurrentUser.Id, Guid.Empty, False)
            If formMailOut.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                Instance.DoCommand("Refresh")
                MailInController.SendDocumentsArchive(AMAState.ManProcId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A procedure without accounts must get one first: the claim dialog opens only if the account
    ''' group form returns OK, and any other result ends the command.
    ''' </summary>
    Public Sub CheckAccountsAndSend(withClaim As Boolean, markAllExists As Boolean, markAllExcludeBills As Boolean)
        If BO.AccountBO.GetAll(AMAState.ManProcId, Nothing, Nothing).Account.Count = 0 Then
            Dim accountDialog = New AccountGroupForm2(Guid.Empty, AMAState.ManProcId)
            If accountDialog.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                ShowCreditorClaimDialog(withClaim, markAllExists, markAllExcludeBills)
                Return
            End If
        Else
            ShowCreditorClaimDialog(withClaim, markAllExists, markAllExcludeBills)
        End If
    End Sub

    ''' <summary>
    ''' The Lite edition is blocked with an info alert. Otherwise the statistic goes directly
    ''' through DMStatisticSender with empty identifiers, and views refresh after the form closes,
    ''' whatever it returned.
    ''' </summary>
    Public Sub ShowMassiveRepayments()
        If Common.g_IsLite Then
            Alert.Info(AMAState.MainForm, "Данный функционал не доступен для редакции ЛАЙТ")
            Exit Sub
        Else
            DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, DMStatisticSections.MassiveRepaymentLivingWages)

            Dim bridge As New LivingWageRepaymentBridge
            Dim addingCreditorsLoop = New FormMassiveRepayments(bridge, Nothing)
            addingCreditorsLoop.ShowDialog(AMAState.MainForm)

            DoCommand("Refresh")
        End If

    End Sub

    ''' <summary>
    ''' Reopens the outcome transaction form until it returns Cancel, OK or 0; any other result
    ''' starts another pass with a fresh CreditorRegistryDS. The starting value Retry forces the
    ''' first pass. Example: the form returns Retry, so a new form opens; it then returns OK, so the
    ''' loop refreshes and stops.
    ''' </summary>
    Public Sub ShowCreditorClaimDialog(withClaim As Boolean, markAllExists As Boolean, markAllExcludeBills As Boolean)
        Dim tempDialog As DialogResult

        tempDialog = DialogResult.Retry

        Do While Not (tempDialog = DialogResult.Cancel OrElse tempDialog = DialogResult.OK OrElse tempDialog = 0)
            Dim CreditorClaimDataTable = New CreditorRegistryDS()

            Dim formNewClPay = New AccountTransactionForm(AMAState.ManProcId, AccountingModelBase.AccountingAccount, AccountingTypeEnum.Outcome,
                                                        withClaim, True, markAllExists, markAllExcludeBills,
                                                            False, CreditorClaimDataTable, Guid.Empty, False, False, Guid.Empty)

            tempDialog = formNewClPay.ShowDialog(AMAState.MainForm)

            ' If the form produced claims and the user's open_create_form_claim_cur setting is
            ' off, the first claim opens in the claim editor.
            If CreditorClaimDataTable.CreditorClaim.Count > 0 AndAlso Not BO.UserBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                Dim claimDialog = New ClaimEditForm(CreditorClaimDataTable.CreditorClaim(0), AMAState.ManProcId, False)
                claimDialog.ShowDialog()
            End If
            ' Refresh runs after every pass, including the last.
            DoCommand("Refresh")
        Loop
    End Sub

    ''' <summary>
    ''' The ProjectGroupAdded handler is attached only while the list is open and removed in
    ''' Finally, so repeated calls do not stack handlers. Errors are logged without the exception,
    ''' and the user's roles are reloaded afterwards either way.
    ''' </summary>
    Public Sub ShowProjectGroupList()
        Dim controllerBase As New GARTARO.Data.CS.UserPermission.UserPermissionController(OBVEVO.Data.DB.g_Connection)
        Try
            AddHandler controllerBase.ProjectGroupAdded, AddressOf OnProjectGroupAdded
            controllerBase.ShowProjectGroupList(Global.CreditorClaims.WorkspaceState.CurrentUser)
        Catch ex As Exception
            _logger.Error("Произошла ошибка при открытии формы со списком рабочих групп")
        Finally
            RemoveHandler controllerBase.ProjectGroupAdded, AddressOf OnProjectGroupAdded
        End Try
        Global.CreditorClaims.WorkspaceState.CurrentUser.UserRoles = controllerBase.GetProjectGroupRoles(Global.CreditorClaims.WorkspaceState.CurrentUser)
    End Sub

    ''' <summary>
    ''' Records a statistic for each project group created from the list.
    ''' </summary>
    Private Sub OnProjectGroupAdded()
        Me.DoSendStatisticToDatamart(DMStatisticSections.ProjectGroupCreate, Nothing)
    End Sub

    ''' <summary>
    ''' The new login form is shown and becomes the application context's main form before the
    ''' current main form closes, and AMAState is marked uninitialized.
    ''' </summary>
    Private Sub OpenMainWindow()
        Dim fp = New LoginForm3(True)
        fp.Show()
        GAppContext.Instance.MainForm = fp
        AMAState.IsInitialized = False
        AMAState.MainForm.Close()
    End Sub

    ''' <summary>
    ''' Delegates to MenuDialogHelpers with the shared AMAState.
    ''' </summary>
    Protected Sub RunProcedureStateUpdate()
        MenuDialogHelpers.ToggleNavigationPanel(AMAState)
    End Sub
End Class
End Namespace
