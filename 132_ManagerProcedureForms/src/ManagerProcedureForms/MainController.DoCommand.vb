' Turns a command string from the user interface into a call on one handler method, and holds the
' few helpers that only this dispatcher uses. DoCommand sets a wait cursor and asks EnabledCommand
' whether the command may run. It then selects a handler by exact key match and passes unknown
' keys on to AMABaseController.DoCommand. Every failure in a handler is caught and shown in an
' error box, and the cursor is reset on every exit path. ShowBackgroundTasks binds a tasks
' controller to the current user, starts background processing only if it is not already running,
' and shows the tasks form modally. The task-panel helpers work on the main form held in AMAState.
Imports OBVEVO.Domain.Document.AnketaDocument
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Domain
Imports OBVEVO.Data.CS
Imports OBVEVO.Forms
Imports OBVEVO.DataExchange
Imports OBVEVO.DataExchange.Controllers
Imports OBVEVO.AutomationEFRSB
Imports OBVEVO.AutomationEFRSB.EFRSBFormController
Imports OBVEVO.UIBase
Imports OBVEVO.Reports
Imports OBVEVO.ReportPreviewPersonal
Imports OBVEVO.MonitoringProcedures.Seed.View.ListForm
Imports OBVEVO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure
Imports GARTARO.Common.CS
Imports OBVEVO.MonitoringProcedures.ProcedureList
Imports OBVEVO.MonitoringProcedures.Main
Imports OBVEVO.MonitoringProcedures.CreditorClaim

Imports OBVEVO.Document
Imports OBVEVO.Analytics.ViewModel
Imports OBVEVO.Data.CS.Analytics
Imports OBVEVO.Analytics.ADOWebAnalyticsModel
Imports OBVEVO.Domain.DomainObjects.Analytics
Imports OBVEVO.Analytics
Imports OBVEVO.NameDeclension.Core.Interfaces
Imports OBVEVO.Domain.Document
Imports OBVEVO.ManagerTask.ViewModels
Imports OBVEVO.ManagerTask
Imports OBVEVO.Domain.ManagerTask
Imports GARTARO.MonitoringProcedures.Seed
Imports OBVEVO.MonitoringProcedures.KommersantMessages
Imports OBVEVO.Data.CS.Document
Imports GARTARO.Data.CS.UserPermission

Imports OBVEVO.Domain.Core.ComboBoxItem
Imports OBVEVO.Domain.Enumerations.CommitteeCreditor
Imports OBVEVO.Data.CS.CommitteeCreditor
Imports OBVEVO.Domain.BackgroundTasks
Imports OBVEVO.Document.Analytics.AnalyticsCardIndex

Imports OBVEVO.Data.CS.LivingWageHistory
Imports OBVEVO.Data.CS.Analytics.ADOWebAnalyticsModel
Imports OBVEVO.Domain.DomainObjects.Document
Imports OBVEVO.Domain.Document.Reestr
Imports GARTARO.MonitoringProcedures.RETP.Stage06_Reports
Imports System.Runtime.CompilerServices
Imports OBVEVO.Common.CS.ReestrCommandsAndSections
Imports OBVEVO.Data.CS.Reestr
Imports OBVEVO.Domain.Reestr
Imports OBVEVO.UIBase.View.ForFormDocument
Imports OBVEVO.Domain.Core
Imports OBVEVO.Document.ForFormDocuments
Imports OBVEVO.Common.CS.Adapter
Imports OBVEVO.Common.CS.Context
Imports OBVEVO.Common.Alert
Imports OBVEVO.ActionLog
Imports OBVEVO.ActionLog.Enums
Imports OBVEVO.Data.CS.Repository
Imports Task = OBVEVO.Domain.ManagerTask.Task
Imports GARTARO.FileStore.Core.Interfaces
Imports GARTARO.BackgroundTasks.Interfaces
Imports GARTARO.BackgroundTasks.Controllers
Imports Interop.Datamart

Namespace ManagerProcedureForms
    Partial Public Class MainController
        Inherits AMABaseController
        Implements IDatamartSender

        ''' <summary>
        ''' Основная функция обработки, вызываемая пользователем через интерфейс
        ''' </summary>
        ''' <param name="command">Строка-команда</param>
        Public Overrides Sub DoCommand(ByVal command As String)
            ' The cursor is set before the Try, so the Finally below resets it on every path
            ' inside the Try, including the early Return when a command is refused.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

            Try
                ' This check covers every command, including those forwarded to the base class in
                ' Case Else. A refused command ends silently with no message, and the Finally
                ' still restores the default cursor.
                If Not EnabledCommand(command) Then
                    Return
                End If

                ' Select Case runs only the first Case whose value matches. If a key could match
                ' two branches, for example when an AppCommands or AppMenuCommands constant has
                ' the same value as a literal listed earlier, only the earlier branch ever runs.
                Select Case command
                    ' The refresh command refills the list and redraws it. FillProcedureList only
                    ' loads the procedure menu items.
                    Case "RefreshProcedureList"
                        Me.FillProcedureListAndRefresh()
                    Case "FillProcedureList"
                        Me.LoadProcedureMenuItems()
                    Case "FillManagerProperties"
                        ' Nothing is passed as the argument, so the handler works with no explicit
                        ' value supplied by the dispatcher.
                        Me.LoadCurrentManager(Nothing)
                    Case "ProcedureChanging"
                        ' Like FillManagerProperties, this command passes Nothing and leaves the
                        ' handler to work from its own state.
                        Me.RefreshProcedureViews(Nothing)
                    Case "SelectProcedureFromRegistry"
                        ' Selection from the registry and selection from the saved state go to two
                        ' different apply methods. Keep them separate when adding new selection
                        ' sources.
                        Me.ApplyLastManagerSelection()
                    Case "SelectProcedureFromState"
                        Me.ApplyCurrentProcedureSelection()
                    ' CreateSectionMenu and UpdateSectionMenu both call RefreshManagerMenu, so the
                    ' section menu is built the same way the first time and on every later update.
                    Case "CreateSectionMenu"
                        Me.RefreshManagerMenu()
                    Case "UpdateSectionMenu"
                        Me.RefreshManagerMenu()
                    Case "UpdateActionMenu"
                        Me.RefreshActionMenuEntries()
                    Case "CheckProxy"
                        Me.RunProxySettingsAsync()
                    Case "ShowLeftPanel"
                        Me.ShowMainFormBusy()
                    Case "HideLeftPanel"
                        Me.HideMainFormBusy()
                    Case "ActionSection"
                        Me.ShowActionSection()
                    Case "ActionNameSection"
                        Me.ShowActionNameSection()
                    Case "ActionGroupSection"
                        Me.ShowActionGroupSection()
                    Case "ContactSection"
                        Me.ShowContactSection()
                    Case "ContactSectionByType"
                        Me.ShowContactSectionByType()
                    Case "ContactSectionByProcedure"
                        Me.ShowContactSectionByProcedure()
                    Case "RegistrySection"
                        Me.ShowRegistrySection()
                    Case "RegistryClaimSection"
                        Me.ShowRegistryClaimSection()
                    Case "RegistryCreditorSection"
                        Me.ShowRegistryCreditorSection()
                    Case "RegistryCurSection"
                        Me.ShowRegistryCurSection()
                    Case "RegistryClaimCurSection"
                        Me.ShowRegistryClaimCurSection()
                    Case "RegistryCreditorCurSection"
                        Me.ShowRegistryCreditorCurSection()
                    Case "RegistryBuildingsSection"
                        Me.ShowRegistryBuildingsSection()
                    Case "RegistryObjectBuildingsSection"
                        Me.ShowRegistryObjectBuildingsSection()
                    Case "RegistryClaimBuildingsSection"
                        Me.ShowRegistryClaimBuildingsSection()
                    Case "RegistryCreditorBuildingsSection"
                        Me.ShowRegistryCreditorBuildingsSection()
                    Case "MailSection"
                        Me.ShowMailSection()
                    Case "MailInSection"
                        Me.ShowMailInSection()
                    Case "MailOutSection"
                        Me.ShowMailOutSection()
                    Case "MailRegistrySection"
                        Me.ShowMailRegistrySection()
                    Case "MailAgreementSection"
                        Me.ShowMailAgreementSection()
                    Case "MailOrderSection"
                        Me.ShowMailOrderSection()
                    Case "MailOtherSection"
                        Me.ShowMailOtherSection()
                    Case "MassaSection"
                        Me.ShowMassaSection()
                    Case "AssemblySection"
                        Me.ShowAssemblySection()
                    Case "AssemblyCreditorSection"
                        Me.ShowAssemblyCreditorSection()
                    ' This key is literal Russian text inside guillemets rather than an
                    ' identifier. The sender must pass exactly this string, quotation marks
                    ' included, or the command falls through to the base class.
                    Case "«Перейти в раздел электронных собраний кредиторов»"
                        Me.ShowElectronicMeetingSection()
                    Case "AssemblyCommitteeCreditorSection"
                        Me.ShowAssemblyCommitteeCreditorSection()
                    Case "AssemblyWorkerSection"
                        ' The worker-assembly key calls ActionGroupContentView, not a
                        ' ShowAssembly...Section method like its neighbours.
                        Me.ActionGroupContentView()
                    Case "AssemblyDevelopers"
                        Me.ShowAssemblyDevelopersSection()
                    Case "PersonalItemList"
                        Me.ShowPersonalItemList()
                    Case "Auction"
                        Me.ShowAuctionSection()
                    Case "Auction2"
                        Me.ShowAuction2Section()
                    Case "Scheduller"
                        Me.ShowSchedulerSection()
                    Case "MassaAllSectionByGroup"
                        Me.ShowMassaAllByGroupSection()
                    Case "MassaAllSectionByList"
                        Me.ShowMassaAllByListSection()
                    Case "MassaDeptorsPropertySection"
                        Me.ShowMassaDeptorsPropertySection()
                    Case "FASection"
                        Me.ShowFASection()
                    Case "AccountingSection"
                        Me.ShowAccountingSection()
                    Case "AccountingAllSection"
                        Me.ShowAccountingAllSection()
                    Case "AccountingIncomeSection"
                        Me.ShowAccountingIncomeSection()
                    Case "AccountingOutcomeSection"
                        Me.ShowAccountingOutcomeSection()
                    Case "AccountingSummarySection"
                        Me.ShowAccountingSummarySection()
                    Case "CashOperationsSection"
                        Me.ShowCashOperationsSection()
                    Case "AnalyticsSection"
                        Me.ShowAnalyticsSection()
                    Case "AnalyticsCardIndex"
                        Me.ShowAnalyticsCardIndex()
                    Case "AnalyticsRequestHistoryWEB"
                        Me.ShowAnalyticsRequestHistory()
                    Case "AnalyticsProfile"
                        Me.ShowAnalyticsProfile()
                    Case "FileExit"
                        Me.CloseMainFormWithOk()
                    Case "FileLogout"
                        Me.SignOutAndReturnToLogin()
                    Case "FileDbAdmin"
                        ' The Boolean selects the mode of the same settings window. False opens it
                        ' in its normal mode, unlike the maintenance command that follows.
                        Me.OpenMaintenanceSettings(False)
                    Case "FileDbAdminMaintenance"
                        Me.OpenMaintenanceSettings(True) ' Будет выполнять только проверку (обслуживание) базы данных
                    Case "ManagerSettings"
                        Me.ChangeManager()
                    Case "ServiceShowTaskListPanel"
                        Me.ShowManagerTaskPanelIfClosed()
                    Case "CollapseManagerTaskListPanel"
                        Me.CollapseManagerTaskListPanel()
                    Case "ServiceCloseManagerTaskPanel"
                        Me.HideManagerTaskPanel()
                    Case "ServiceCloseManagerTaskPropsPanel"
                        Me.ReloadMainForm()
                    Case "ServiceUpdateManagerTaskPanel"
                        Me.ResetMainForm()
                    Case "ExpandManagerTaskListPanel"
                        ' Calls the private helper defined at the end of this class. That helper
                        ' expands the panel with no settings check.
                        ExpandManagerTaskListPanel()
                    ' Keys taken from constants are mixed with literal strings in one Select.
                    ' Changing a constant's value can silently move a command to a different
                    ' branch or into Case Else.
                    Case AppCommands.User.ShowAll
                        Me.ShowUserPermissions()
                    Case "ServiceReplica"
                        Me.CreateOfflineDatabase()
                    Case "ServiceMergeReplica"
                        Me.StartSynchronization()
                    Case "ServiceMergeReplica2"
                        Me.ReturnToMainDatabase()
                    Case "ServiceResetReplica"
                        Me.SyncOfflineDatabase()
                    Case "ServiceUserPasswd"
                        Me.ShowUserProfile2()
                    Case "ServiceParams"
                        Me.OpenManagerSettings()
                    Case "ServiceLookups"
                        Me.OpenInfoDialog()
                    Case "BackgroundProces"
                        ' The call passes Nothing, so the background tasks form gets the main form
                        ' from AMAState as its owner.
                        Me.ShowBackgroundTasks(Nothing)
                        ' ShowBackgroundTasks shows its form modally, so this statistic is sent
                        ' only after the user closes it. If the dialog throws, control jumps to
                        ' the Catch and no statistic is sent.
                        DoSendStatisticToDatamart(DMStatisticSections.BackgroundTasksMonitoringBackgroundTasksFromMainMenu, Nothing)
                    Case "ServiceLivingWage"
                        Me.OpenSubsistenceMinimumReference()
                    Case "OpenDatamartConsents"
                        Me.OpenDatamartAppointments()
                    Case "OpenDatamartRegPetition"
                        Me.OpenDatamartRegAppointment()
                    Case "ServiceExportContact"
                        Me.ExportContactsToXml()
                    Case "ServiceExportProcedure"
                        Me.ExportProcedureReport()
                    Case "ServiceExportReportXML"
                        Me.ExportProcedureToXmlViaDialog()
                    Case "ServiceExportReportXMLN"
                        Me.ExportReportToXml()
                    Case "ServiceImportAssets"
                        Me.ImportInventoryFile()
                    Case "ServiceImportCreditorExcel"
                        Me.ImportCreditors()
                    Case "ServiceFileExplorer"
                        Me.OpenProcedureFolder()
                    Case "ServiceStatute"
                        Me.ShowNormativeBase()
                    Case "ServiceCalendar"
                        Me.ShowWorkCalendar()
                    Case "ServiceCalculator"
                        Me.StartCalculator()
                    Case "ServiceLicenceManager"
                        Me.ShowD8Dialog()
                    Case "AdditionManager"
                        Me.ShowAdditionManager()
                    Case "BlockingWorkplace"
                        Me.InvokeMainFormHelper()
                    Case "RunLastAvailableUpdate"
                        Me.ShowRegistryForm()
                    Case "GoToVote"
                        Me.OpenDocumentation()
                    Case AppCommands.Service.FormTemplate
                        Me.ShowReportSettings()
                    Case AppCommands.Service.ActionTemplate
                        Me.ShowReportPreview()
                    Case AppCommands.Manager.ShowAll
                        Me.EditPassport()
                    Case AppCommands.Manager.Create
                        Me.EditPassportDetails()
                    Case AppCommands.UserRole.ShowAll
                        ShowUserRoleHelp()
                    Case "AccountTransaction1CImport"
                        Me.ImportAccountTransactions()
                    Case "Contact1CImport"
                        Me.ImportContactsFrom1C()
                    Case "ServiceBankruptcyPetitionPhysical"
                        Me.OpenBankruptcyPetition()
                    Case "ServiceElrolorLogin"
                        Me.AuthorizeElrolorAccount()
                    Case "ServiceElrolorAssembly"
                        Me.SendCreditorMeetingMessage()
                    Case "ServiceFedresursArbitralDecree"
                        ' In this branch the order is reversed: the statistic is sent before the
                        ' message form is prepared. It is therefore recorded even if
                        ' PrepareFedresursMessage later fails.
                        DoSendStatisticToDatamart(DMStatisticSections.EFRSB_FormArbitralDecree, Nothing)
                        ' The first argument is a fixed caption naming the menu the request came
                        ' from. The three remaining arguments are passed as Nothing.
                        Me.PrepareFedresursMessage("Меню ЕФРСБ (Подача сообщения о введении)", Nothing, Nothing, Nothing)
                    Case "ServiceElrolorNewMessage"
                        Me.SendElrolorMessage()
                    Case "ServiceElrolorNewDeptor"
                        Me.CreateNewDebtor()
                    Case "ServiceElrolorAssemblyResult"
                        Me.SendCreditorMeetingResult()
                    Case "ServiceElrolorCommAssembly"
                        Me.SendCommitteeMessage()
                    Case "ServiceElrolorCommAssemblyResult"
                        Me.SendCommitteeResult()
                    Case "ServiceElrolorWorkerAssembly"
                        Me.SendWorkerAssemblyMessage()
                    Case "ServiceElrolorWorkerAssemblyResult"
                        Me.SendWorkerAssemblyResult()
                    Case "ServiceElrolorBuilderAssembly"
                        Me.SendBuilderAssemblyMessage()
                    Case "ServiceElrolorBuilderAssemblyResult"
                        Me.SendBuilderAssemblyResult()
                    Case "ServiceElrolorProcedureExtension"
                        Me.SendProcedureExtensionMessage()
                    Case "ServiceElrolorNewTradeMessage"
                        Me.ShowTradesSubmissionHelp()
                    Case "ServiceElrolorReceivingDemand"
                        Me.ShowRequirementReceiptHelp()
                    Case "ServiceElrolorStatementAU"
                        Me.SendStatementMessage()
                    Case "ServiceElrolorAppraiserReport"
                        Me.SendAppraiserReport()
                    Case "ServiceElrolorDeliberateBankruptcy"
                        Me.SendDeliberateBankruptcyMessage()
                    Case "ServiceElrolorFailureToApplyRulesOnExemption"
                        Me.SendExemptionRulesFailure()
                    Case "ServiceElrolorDeclarationPersonSubsidiary"
                        Me.SendPersonSubsidiaryDeclaration()
                    Case "ServiceElrolorActPersonSubsidiary"
                        Me.SendActPersonSubsidiaryMessage()
                    Case "ServiceSatisfactionApplications"
                        Me.SendSatisfactionApplications()
                    Case "ServiceElrolorCreditorChoiceRightSubsidiary"
                        Me.SendCreditorChoiceRightMessage()
                    Case "ServiceElrolorPropertyInventoryResult"
                        Me.SendPropertyInventoryResult()
                    Case "ServiceElrolorCompletionOfProcedures"
                        Me.SendProcedureCompletionMessage()
                    Case "ServiceElrolorOnTerminationOfProceedings"
                        Me.SendTerminationOfProceedings()
                    Case "NoticeOfCollectionFromArbitrManager"
                        Me.SendCollectionNotice()
                    Case "ServiceIllegalActions"
                        Me.SendIllegalManagerActionsMessage()
                    Case "ServiceElrolorAboutLiberationAU"
                        Me.SendLiberationOrDismissalMessage()
                    Case "ServiceEFRSBFinalReport"
                        Me.OpenFinalReport()
                    Case "ServiceElrolorList"
                        Me.ShowEfrsbMessages()
                    Case "ServiceElrolorNewMessageBySearch"
                        Me.ChooseAndSendEfrsbMessage()
                    Case "ServiceArbitrActOfWebsite"
                        Me.OpenArbitrVerdictPage()
                    Case "ServiceCourtDocuments"
                        Me.ShowProcedureSettings()
                    Case "CommunityOpenAMAForum"
                        Me.OpenInstructionPage26()
                    Case "OpenDatamart"
                        Me.OpenDatamartHome()
                    Case "OpenDeals"
                        Me.ShowChildDialog()
                    Case "OpenDepositCourt"
                        Me.OpenCompletedProcedureAnalysis()
                    Case "ImportBankStatement"
                        Me.ImportBankStatement()
                    Case AppMenuCommands.Import.UniversalFromExcel.MassaObject
                        Me.ImportObjectsKm()
                    Case AppMenuCommands.Import.UniversalFromExcel.MassaNDS
                        Me.ImportNds()
                    Case AppMenuCommands.Import.UniversalFromExcel.MassaCash
                        Me.ImportCash()
                    Case AppMenuCommands.Import.UniversalFromExcel.MassaDeptorsDebt
                        Me.ImportDeptorsDebt()
                    Case AppMenuCommands.Import.UniversalFromExcel.Contacts
                        Me.ImportContacts()
                    Case AppMenuCommands.Import.UniversalFromExcel.IncomeOutcome
                        Me.ImportAccountTransactions2()

                    Case AppMenuCommands.Import.StandartForms.MassaObject
                        ' The standard-form object import reuses the handler of
                        ' ServiceImportAssets, so both menu entries behave the same.
                        Me.ImportInventoryFile()
                    Case AppMenuCommands.Import.StandartForms.Creditors
                        ' The standard-form creditor import reuses the handler of
                        ' ServiceImportCreditorExcel.
                        Me.ImportCreditors()
                    Case AppMenuCommands.Import.Procedure
                        Me.ImportProcedure()
                    Case "ShowManagerReportPreviewCommand"
                        ' The command is handled on purpose by doing nothing. Listing it here
                        ' keeps it out of Case Else, so the base class never receives it.
                        Me.DoNothing()
                    Case "Refresh", "StateChanged"
                        ' Refresh and StateChanged are also absorbed here with no action and never
                        ' forwarded to the base class.
                        Me.DoNothing()
                    Case "Km1CImport"
                        Me.ImportEstateFrom1C()
                    Case "HelpAbout"
                        Me.ShowProcedureInfo()
                    Case "HelpDocBase"
                        Me.ShowNormativeBaseOrHelp()
                    Case "HelpMailFeedback"
                        Me.SendSupportEmail()
                    Case "HelpShowLog"
                        Me.OpenLogFile()
                    Case "HelpForumAsk"
                        Me.OpenInstructionPage25()
                    Case "HelpForumFind"
                        Me.OpenInstructionPage24()
                    Case "HelpForumVisit"
                        Me.OpenInstructionPage23()
                    Case "HelpDocumentation"
                        Me.OpenInstructionPage21()
                    Case "ActionLog"
                        Me.ShowReferenceDialog()
                    Case "RegistryMailIn"
                        Me.OpenAccountForm()
                    ' Выплаты
                    Case "RegistryAccountTransactionOutcome"
                        ' By the command keys, the three flags are post, EFRSB and Kommersant in
                        ' that order. Plain outcome passes all False, and each variant sets
                        ' exactly one flag to True.
                        Me.CheckAccountsAndSend(False, False, False)
                    Case "RegistryAccountTransactionPostOutcome"
                        Me.CheckAccountsAndSend(True, False, False)
                    Case "RegistryAccountTransactionEfrsbOutcome"
                        Me.CheckAccountsAndSend(False, True, False)
                    Case "RegistryAccountTransactionKommersantOutcome"
                        Me.CheckAccountsAndSend(False, False, True)
                    Case "RegistryMassiveLivingWageRepayments"
                        Me.ShowMassiveRepayments()
                    Case "InstallWordAddin"
                        Me.EnsureWordClosedForInstall()
                    Case "UninstallWordAddin"
                        Me.EnsureWordClosedForUninstall()
                    Case "SignDigitalSignature"
                        Me.OpenSignatureUtility()
                    Case "OpenMIRENORUtil"
                        Me.OpenPostalLettersUtility()
                    Case "BankExtractsOrders"
                        Me.OpenBankStatementsDialog()
                    Case "CreateSpecialAccountApplication"
                        Me.FormAccountOpeningRequest()
                    Case "SelectSpecialAccountApplication"
                        Me.SendArchiveToBank()
                    Case "OpenPacketRequestSettings"
                        Me.ShowRequestSettings()
                    Case AppCommands.ProjectGroup.ShowAll
                        Me.ShowProjectGroupList()
                    Case Else
                        ' Unknown keys go to the base controller while still inside this Try.
                        ' Base-class errors are therefore shown by the same error box, and the
                        ' cursor is reset as well.
                        MyBase.DoCommand(command)
                End Select


            Catch ex As Exception
                ' The exception is shown and not rethrown, so code that calls DoCommand never sees
                ' a failure. Nothing is passed as the second argument of ShowErrorBox.
                ShowErrorBox(ex, Nothing)
            Finally
                ' The Finally runs on every path out of the Try: normal completion, the early
                ' Return for a refused command, and a caught exception.
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' The method is public with an optional owner, so other code can open the dialog over its
        ''' own window. When owner is Nothing, the main form is used as the owner.
        ''' </summary>
        Public Sub ShowBackgroundTasks(Optional ByVal owner As IWin32Window = Nothing)
            ' The controller is bound to the current employer's Id. WorkspaceState.CurrentUser
            ' must be set before this is called.
            Dim tController As IBackgroudTasksController = New BackgroundTasksController(WorkspaceState.CurrentUser.Id,
                                                                                         New Global.App.Analytics.CardIndex.BackgroundTasksBridge())

            ' Using disposes the form when the modal dialog closes or when an exception leaves the
            ' block.
            Using mForm As New GARTARO.MassReport.Forms.Forms.BackgroundTasks.FormBackgroundTasks(tController)

                ' A new BackgroundProcessManager2 is created on every call. It is handed to
                ' DoStartBackgroundTasks only when processing has to be started here, and it is
                ' updated after the dialog closes.
                Dim tBPMan = New Global.BackgroundTasks.BackgroundProcessManager2()

                ' The check keeps a second run from starting when background tasks are already
                ' running. In that case this call's manager is not passed to the starter, but the
                ' form is still shown.
                If Not GARTARO.Data.CS.BackgroundTasks.BackgroundProcessManager.BackgroundTasksIsRunning() Then
                    ' The worker info carries the current user's Id as AuthorId, the same Id the
                    ' controller was built with. Both depend on WorkspaceState.CurrentUser already
                    ' being set.
                    GARTARO.Data.CS.BackgroundTasks.BackgroundProcessManager.DoStartBackgroundTasks(New TasksWorkerInfo() With {.AuthorId = WorkspaceState.CurrentUser.Id}, tBPMan)
                End If

                ' The two-argument If returns owner when it is not Nothing; otherwise it returns
                ' the main form. ShowDialog blocks until the user closes the tasks form.
                mForm.ShowDialog(If(owner, Me.AMAState.MainForm))
                ' This runs only after the modal dialog has closed, and it passes Nothing to the
                ' local manager's UpdateViewForNewData.
                tBPMan.UpdateViewForNewData(Nothing)
            End Using
        End Sub

        ''' <summary>
        ''' A new UserPermissionController is built on the global connection on each call and is not
        ''' kept. The role help is shown from that temporary controller.
        ''' </summary>
        Private Sub ShowUserRoleHelp()
            Dim controller As UserPermissionController = New UserPermissionController(OBVEVO.Data.DB.g_Connection)
            controller.ShowRoleHelp()
        End Sub

        ''' <summary>
        ''' The panel is expanded with no settings check, unlike the collapse helper below, which
        ''' first tests AManagerTaskOpened.
        ''' </summary>
        Private Sub ExpandManagerTaskListPanel()
            Me.AMAState.MainForm.ExpandTasksListPanel()
        End Sub

        Private Sub CollapseManagerTaskListPanel()
            ' The command has an effect only when AManagerTaskOpened is True; otherwise it does
            ' nothing. AShowManagerTaskPanel is set to False before the form collapses the list,
            ' so the setting already reflects the hidden state when the collapse runs.
            If Settings.Instance.AManagerTaskOpened Then
                Settings.Instance.AShowManagerTaskPanel = False
                Me.AMAState.MainForm.CollapseManagerTaskList()
            End If
        End Sub
    End Class
End Namespace
