' Acts as the controller for the creditor registry screen: it decides which toolbar commands are
' enabled or checked, dispatches each command name to a handler, and defines the shared action and
' menu objects the view builds its toolbar from. Handlers that change data first pass an employee
' permission check, which is enforced only in the ProPlus edition. Some also pass a procedure
' licence-state check, then open a modal form and re-issue "Refresh" when that form returns OK.
' The Excel exports build SQL locally, read rows into row models, and hand them to an export
' controller shown under a progress form. The menus that depend on the debtor kind are built
' lazily and cached in shared fields, one per kind.
Imports Common = OBVEVO.Common.Common
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DAO
Imports OBVEVO.Domain
Imports log4net
Imports OBVEVO.UIBase
Imports UIBase = OBVEVO.UIBase
Imports Action = OBVEVO.UIBase.Action
Imports GARTARO.Common.CS

Namespace ManagerProcedureForms
''' <summary>
''' Контролёр реестра кредиторов
''' </summary>
Public Class RegistryController
    Inherits GridViewBase
    ''' <summary>
    ''' Per-instance log4net logger; each caught permission-check exception is written here before
    ''' the user sees the generic access warning.
    ''' </summary>
    Private ReadOnly _logger As ILog = LogManager.GetLogger(GetType(RegistryController))

    ''' <summary>
    ''' Ссылка на единственный экземпляр контролера
    ''' </summary>
    Private Shared _instance As RegistryController = Nothing
    ''' <summary>
    ''' Every construction overwrites the shared _instance, so RegistryControllerInstance always
    ''' returns the most recently built controller, whether it came from New or from Create.
    ''' </summary>
    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        _instance = Me
    End Sub

    ''' <summary>
    ''' Read/write access to the shared instance; the setter lets callers replace or clear it (for
    ''' example with Nothing) independently of construction.
    ''' </summary>
    Public Shared Property RegistryControllerInstance() As RegistryController
        Get
            Return _instance
        End Get
        Set(ByVal value As RegistryController)
            _instance = value
        End Set
    End Property


    ''' <summary>
    ''' Определяет тип папки должника
    ''' </summary>
    Protected ReadOnly Property TypeDeptor() As ReportKind
        Get
            ' The debtor record is reloaded from the data layer on every property read, so
            ' repeated uses of TypeDeptor in one command each hit the database.
            Dim deptor = DeptorBO.GetById(Me.AMAState.DebtorID)
            Dim deptorEntry As DeptorDS.DeptorRow = Nothing
            If deptor.Deptor.Any() Then
                deptorEntry = deptor.Deptor(0)
            End If
            ' With no row for the debtor, the kind falls back to the flags on AMAState; with a
            ' row, DeptorBO classifies the row itself. In both branches Builder is tested before
            ' Physical, so a debtor matching both is reported as Builder. Anything else, including
            ' a missing row with neither flag set, ends at Standart.
            If deptorEntry Is Nothing Then
                'для совместимости с 3.2
                If Me.AMAState.IsBuilderDeptor Then
                    Return ReportKind.Builder
                ElseIf Me.AMAState.IsPhysicalDeptor Then
                    Return ReportKind.Physical
                End If
            Else
                If DeptorBO.IsBuilder(deptorEntry) Then
                    Return ReportKind.Builder
                ElseIf DeptorBO.IsPhysical(deptorEntry) Then
                    Return ReportKind.Physical
                End If
            End If
            Return ReportKind.Standart
        End Get
    End Property


    ''' <summary>
    ''' Replaces the shared instance with a fresh controller; the constructor already assigns
    ''' _instance, so the assignment here stores the same object.
    ''' </summary>
    Public Shared Sub Create(ByVal view As OBVEVO.UIBase.IView)
        _instance = New RegistryController(view)
    End Sub

    ''' <summary>
    ''' The registry-specific commands are enabled only while a procedure is selected; every other
    ''' command falls through to the base class. DoCommand checks this first, so a disabled command
    ''' is silently ignored there.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Dim proc As Boolean = MyBase.AMAState.IsProcedureSelected

        Select Case command
            Case "PrintRegistry", "CheckRegistry", "NewClaim", "ImportMenu", "GridSettingsMenu", "Filters"
                Return proc

            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
    End Function

    ''' <summary>
    ''' Makes the two section buttons (ActionTypes.Checked in RegistryActions) behave as a pair: at
    ''' most one can match the single RegistryClaimSectionKey value at a time.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        Select Case command
            Case "RegistryClaimSection"
                ' A section command shows as checked when AMAState.RegistryClaimSectionKey holds its name.
                Return MyBase.AMAState.RegistryClaimSectionKey = "RegistryClaimSection"
            Case "RegistryCreditorSection"
                Return MyBase.AMAState.RegistryClaimSectionKey = "RegistryCreditorSection"
            Case Else
                Return MyBase.CheckedCommand(command)
        End Select
    End Function

    ''' <summary>
    ''' Проверяет открытие формы требования с проверкой уровня доступа сотрудника
    ''' </summary>
    Private Function CheckEmplAccess(operation As String) As Boolean

        ' The permission lookup runs only in the ProPlus edition; in other editions the method
        ' returns True without checking. An exception from the checker is logged and handled
        ' exactly like a denial, so a failing lookup never grants access.
        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, operation)) Then

                Alert.Warning(MyBase.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return False
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(MyBase.AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns before changing the cursor when the command is disabled. Otherwise the wait cursor
    ''' is set, and the Finally block restores the default cursor even when a handler throws;
    ''' handler exceptions are shown in an error box rather than propagated.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If Not EnabledCommand(command) Then
            Return
        End If

        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command

                Case Else
                    ' Import commands are matched by position first. The command's index in
                    ' GetImportItems for the current debtor kind selects row index of
                    ' GetQueueKeys, whose column 0 is the queue and column 1 the part. For
                    ' example, the third import item (index 2) imports into queues(2,0) and part
                    ' queues(2,1). TypeDeptor is evaluated twice here, so the debtor row is loaded
                    ' twice.
                    Dim index As Integer = Array.IndexOf(MenuCommandNames.GetImportItems(Me.TypeDeptor), command)
                    If index >= 0 Then

                        Dim queues As Byte(,) = MenuCommandNames.GetQueueKeys(Me.TypeDeptor)
                        If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                            Me.ImportCreditors(queues(index, 0), queues(index, 1))
                        End If

                    Else

                        ' Non-import commands are dispatched by name. Apart from
                        ' ServiceInstruction and the two Excel exports, each one passes
                        ' CheckEmplAccess before its handler runs, and most handlers repeat the
                        ' check themselves.
                        Select Case command
                            Case "ServiceInstruction"
                                ' Opens the instruction URL through the shell, so the user's
                                ' default handler for that URL shows the page.
                                System.Diagnostics.Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.RegistryClaimSection))

                            Case "PrintRegistry"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    Me.PrintRegistry()
                                End If

                            Case "CheckRegistry"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    Me.CheckRegistry()
                                End If

                            Case "NewClaim"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    Me.NewStatement()
                                End If

                            Case "NewStatement"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    Me.NewBaseStatement()
                                End If

                            Case "ImportAllQueues"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    ' Queue 0 and part 0 are passed for "ImportAllQueues", which
                                    ' matches the "Все очереди" item that GetImportMenu appends
                                    ' after the per-queue items.
                                    ImportCreditors(0, 0)
                                End If

                            Case "MassRepaymentClaims"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    MassRepaymentClaims()
                                End If


                            Case "RegistryReportForAU"
                                If CheckEmplAccess(AppCommands.CommonEmployer.Create) Then
                                    Me.RegistryReportForAU()
                                End If

                            Case "ExportExcelHistoryList"
                                Me.ExportHistoryListToExcel()

                            Case "ExportExcelCreditorList"
                                Me.ExportCreditorsToExcel()

                            Case Else
                                ' Unknown names, including "Refresh" issued by the handlers below,
                                ' go to the base grid controller.
                                MyBase.DoCommand(command)
                        End Select

                    End If
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Форма массового погашения кредиторских требований
    ''' </summary>
    Private Sub MassRepaymentClaims()
        ' The permission check is repeated here with Nothing as the alert owner, so the warning is
        ' not parented to the main form, unlike in CheckEmplAccess.
        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                   Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' A missing main debtor account does not block the operation. The user is told how to
        ' create one and may still open the form by answering Yes.
        If Not DeptorAccountBO.HasMainDeptorAccount(Me.AMAState.ManProcId) Then
            If Not Alert.YesNo(Nothing, "Для массового погашения требований необходимо создать основной счёт должника. Это можно сделать на форме свойств должника, на вкладке ""счета""." & vbCrLf & vbCrLf & "Открыть форму массового погашения требований?") Then
                Return
            End If
        End If


        ' The form is disposed by Using; the grid is refreshed only when the form returns OK, so a
        ' cancelled repayment leaves the view untouched.
        Using form As New MassRepaymentForm(Me.AMAState.ManProcId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID)
            If form.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
                Me.DoCommand("Refresh")
            End If
        End Using
    End Sub

    Private Sub RegistryReportForAU()
        ' Takes row 0 of the result without checking for emptiness, so the managed procedure must
        ' exist for the current ManProcId. The stored registry_report_data and short name from
        ' that row are passed to the report form together with the row itself.
        Dim rowManagerProcedure As ManagerProcedureDS.ManagerProcedureRow =
            ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId).ManagerProcedure(0)
        Dim f As New RegistryReportForm(Me.AMAState.ManProcId, rowManagerProcedure.registry_report_data,
                                         rowManagerProcedure.p_shortname, rowManagerProcedure)
        f.ShowDialog(Me.AMAState.MainForm)
    End Sub

    Private Sub ExportHistoryListToExcel()
        ' Both Excel exports are refused in the Lite edition before any data is read.
        If Common.g_IsLite Then
            Alert.Info(Me.AMAState.MainForm, "Данный функционал недоступен для редакции ЛАЙТ.")
            Return
        End If

        ' The procedure id for the period form comes from the global MainController; CType throws
        ' if the application controller is a different type. The history query below uses this
        ' controller's own AMAState.ManProcId.
        Dim procId = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
        Using periodSelectionForm As New GARTARO.Data.CS.CustomMessageBox.Forms.FormPeriodSelection(procId, GARTARO.Data.CS.CustomMessageBox.Controller.PeriodSelectionController.GetSettingsForHistory())
            ' A cancelled period dialog ends the export; the chosen start and end dates are read
            ' from the dialog while it is still undisposed inside the Using block.
            If Not periodSelectionForm.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
                Return
            End If

            Dim historyRows = HistoryListInfo(Me.AMAState.ManProcId, periodSelectionForm.GetStartPeriodDate, periodSelectionForm.GetEndPeriodDate)
            ' An empty period is reported and nothing is generated. The checkbox states from the
            ' period dialog are passed to the Excel table together with the dates and rows.
            If Not historyRows.Any Then
                Alert.Info(Me.AMAState.MainForm, "В выбранном периоде нет погашений.")
                Return
            End If

            Dim creditorClaimHistoryExcelTable As New GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.CreditorClaimHistoryExcelTable(Me.AMAState.ManProcId,
                                                                                                                               periodSelectionForm.GetStartPeriodDate,
                                                                                                                               periodSelectionForm.GetEndPeriodDate,
                                                                                                                               historyRows,
                                                                                                                               periodSelectionForm.GetCheckBoxStates)
            Dim ExportExcelController As New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(MyBase.AMAState.MainForm, creditorClaimHistoryExcelTable)
            Dim formProgress As New OBVEVO.Common.FormProgress("Генерация документа", ExportExcelController)
            ' Generation is started on the export controller before the modal progress form is
            ' shown; that form receives the same controller. The datamart statistic is sent after
            ' the progress dialog closes.
            ExportExcelController.StartGeneratingProcess()
            formProgress.ShowDialog(Me.AMAState.MainForm)

            DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PlanCreditors)
        End Using
    End Sub

    Public Sub ExportCreditorsToExcel()
        If Common.g_IsLite Then
            Alert.Info(Me.AMAState.MainForm, "Данный функционал недоступен для редакции ЛАЙТ.")
            Return
        End If

        Dim procId = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
        ' An empty creditor list is reported and no document is generated.
        Dim creditorInfo = GetCreditorInfo(procId)

        If Not creditorInfo.Any Then
            Alert.Info(Me.AMAState.MainForm, "Список кредиторов пуст.")
            Return
        End If

        Dim CreditorExcelTable As New GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor.CreditorExcelTable(procId, creditorInfo)
        Dim exportExcelController As New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(MyBase.AMAState.MainForm, CreditorExcelTable)
        Dim formProgress As New OBVEVO.Common.FormProgress("Генерация документа", exportExcelController)
        exportExcelController.StartGeneratingProcess()
        formProgress.ShowDialog(Me.AMAState.MainForm)
    End Sub

    ''' <summary>
    ''' Reads repayment history for one managed procedure within an inclusive date range (both
    ''' bounds compared as DbType.Date). The debtor's builder flag goes to each row model. Any
    ''' failure, including a bad connection or SQL error, is rethrown as BOException with the
    ''' original exception as inner.
    ''' </summary>
    Private Function HistoryListInfo(ByVal manProcId As Guid, ByVal periodBegin As DateTime, ByVal periodEnd As DateTime) As IEnumerable(Of GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel)
        Try
            Dim result As New List(Of GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel)
            ' The DAO's select command is used only as a command bound to the shared connection;
            ' its text is replaced by the local SQL before any parameters are added.
            Using selectCommand As IDbCommand = (New CreditorClaimHistoryDAO(DB.g_Connection)).SelectAllCommand
                selectCommand.CommandText = GetPeriodHistorySQL()
                selectCommand.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid)
                selectCommand.AddParameterWithValue("@period_start", periodBegin, DbType.Date)
                selectCommand.AddParameterWithValue("@period_end", periodEnd, DbType.Date)

                Using reader As IDataReader = selectCommand.ExecuteReader()
                    While reader.Read()
                        result.Add(New GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory.HistoryRowExcelModel(reader, Me.AMAState.IsBuilderDeptor))
                    End While
                End Using

                ' Assigning to the function name sets the return value; it is returned after both
                ' Using blocks have disposed the reader and command, since the list is fully
                ' materialised first.
                HistoryListInfo = result
            End Using
        Catch ex As Exception
            Throw New BOException("Произошла ошибка при получении списка погашений", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same reading pattern as HistoryListInfo, but with only the procedure parameter; each reader
    ''' row becomes one CreditorRowExcelModel.
    ''' </summary>
    Private Function GetCreditorInfo(ByVal manProcId As Guid) As IEnumerable(Of GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor.CreditorRowExcelModel)
        Try
            Dim result As New List(Of GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor.CreditorRowExcelModel)
            Using selectCommand As IDbCommand = (New CreditorClaimHistoryDAO(DB.g_Connection)).SelectAllCommand
                selectCommand.CommandText = GetCreditorListSQL()
                selectCommand.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid)
                Using reader As IDataReader = selectCommand.ExecuteReader()
                    While reader.Read
                        result.Add(New GARTARO.Data.CS.Documents.ExportExcel.Model.Creditor.CreditorRowExcelModel(reader))
                    End While
                End Using

                GetCreditorInfo = result
            End Using
        Catch ex As Exception
            Throw New BOException("Произошла ошибка при получении списка кредиторов", ex)
        End Try
    End Function

    ''' <summary>
    ''' Joins history to claim, registry entry and creditor with LEFT JOINs. The WHERE conditions on
    ''' CR and CCH still discard rows whose claim or registry entry is missing. The parameter names
    ''' here must match those added in HistoryListInfo.
    ''' </summary>
    Private Function GetPeriodHistorySQL() As String
        Dim builder As New System.Text.StringBuilder
        builder.Append("SELECT CR.contact_id AS contact_id, CR.queue AS claim_queue, CR.part AS claim_part, ")
        builder.Append("CC.claim_id AS claim_id, CC.claim_group_id as claim_group_id, CC.claim_ref_id as claim_ref_id, CC.claim_sum AS claim_sum, ")
        builder.Append("CCH.date_paid AS hist_paid_date, CCH.sum_paid AS hist_paid_sum, ")
        builder.Append("C.inn, C.ogrn ")
        builder.Append("FROM ((CreditorClaimHistory AS CCH ")
        builder.Append("LEFT JOIN CreditorClaim AS CC ON CC.claim_id = CCH.claim_id) ")
        builder.Append("LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) ")
        builder.Append("LEFT JOIN Creditor as C ON CR.contact_id = C.contact_id ")
        ' hist_id = root_id keeps only rows that are their own root, so one history chain
        ' contributes one row. The date bounds are inclusive: a payment dated exactly on
        ' period_end is included.
        builder.Append("WHERE CCH.hist_id = CCH.root_id AND CR.manproc_id = @manproc_id AND CCH.date_paid >= @period_start AND CCH.date_paid <= @period_end ")
        ' Queue filter by number: 1 through 10, 41 through 44, and 50 pass; for example, queue 11
        ' or 45 is excluded. AND binds tighter than OR, so the three ranges are alternatives and
        ' the outer parentheses keep them together against the earlier ANDs.
        builder.Append("AND (CR.queue >= 1 AND CR.queue <= 10 OR CR.queue >= 41 AND CR.queue <= 44 OR CR.queue = 50)")

        Return builder.ToString
    End Function

    ''' <summary>
    ''' Uses AppendLine, so the clauses are separated by line breaks rather than the trailing spaces
    ''' GetPeriodHistorySQL relies on. Only registry entries with part greater than 0 are listed.
    ''' C.* brings every Contact column, which CreditorRowExcelModel reads from the reader.
    ''' </summary>
    Private Function GetCreditorListSQL() As String
        Dim builder As New System.Text.StringBuilder
        builder.AppendLine("SELECT CR.creditor_no, CR.date_in, CR.creditor_bank_is_structured, CR.creditor_bank_requisites, CR.creditor_bank_name, ")
        builder.AppendLine("CR.creditor_bank_branch_name, CR.creditor_bank_bik, CR.creditor_bank_korrschet, CR.creditor_bank_schet, C.* ")
        builder.AppendLine("FROM CreditorRegistry CR LEFT JOIN Contact C ON C.contact_id = CR.contact_id  ")
        builder.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.part > 0")

        Return builder.ToString
    End Function

    Private Sub PrintRegistry()

        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' The parameters form is shown modally without an owner and is not disposed explicitly
        ' after closing.
        Dim form As New RegistryParamsForm(Me.AMAState.ManProcId, Global.CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, Global.CreditorClaims.WorkspaceState.CurrentUser.Id)
        form.ShowDialog()
    End Sub

    Private Sub NewStatement()

        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        'проверяем право редактирования процедуры
        Dim procState As ValidationState = LicenseManager3.GetProcedureState(Me.AMAState.ManProcId)
        ' A read-only procedure stops the operation with a dialog. A warning state only shows the
        ' configured warning and lets the operation continue; other states proceed silently.
        If procState = ValidationState.ReadOnlyState Then
            Call New ProcedureReadOnlyDialog().Show(Me.AMAState.MainForm)
            Return
        End If
        If procState = ValidationState.WarningState Then
            Alert.Warning(AMAState.MainForm, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        ' The queue selection form opens modeless, so no Refresh follows here; empty ids, False
        ' flags and empty strings are passed for the optional fields.
        Dim form As New SelectQueueForm(Me.AMAState.ManProcId, Me.AMAState.IsBuilderDeptor, Guid.Empty, Guid.Empty, False, "", "", "", "", "", False)
        form.Show(Me.AMAState.MainForm)
    End Sub


    ''' <summary>
    ''' Follows the same permission and licence-state gates as NewStatement, then opens the
    ''' statement card through a CreditorStatementBridge instead of the queue selection form.
    ''' </summary>
    Private Sub NewBaseStatement()

        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        'проверяем право редактирования процедуры
        Dim procState As ValidationState = LicenseManager3.GetProcedureState(Me.AMAState.ManProcId)
        If procState = ValidationState.ReadOnlyState Then
            Call New ProcedureReadOnlyDialog().Show(Me.AMAState.MainForm)
            Return
        End If
        If procState = ValidationState.WarningState Then
            Alert.Warning(AMAState.MainForm, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        'Отправка статистики в Datamart
        Dim appController = TryCast(AMABaseController.Instance, MainController)
        If appController IsNot Nothing Then
            appController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.RegistryOpenCreditorStatement, Nothing)
        End If

        ' Показ диалога
        ' Откроется форма редактирования карточки заявления кредитора
        Dim formBridge = New CreditorStatementBridge()
        ' The props controller owns the procedure id and bridge; the form wraps it, is disposed by
        ' Using, and the grid refreshes only on OK.
        Dim controller = New GARTARO.CreditorRegistry.Controllers.StatementPropsController(Me.AMAState.ManProcId, formBridge)
        Using form = New GARTARO.CreditorRegistry.Forms.FormStatementProps(controller)
            If form.ShowDialog(Me.AMAState.MainForm) = DialogResult.OK Then
                'обновляем данные если на форме была нажата кнопка применить или ОК
                Me.DoCommand("Refresh")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Импорт требований кредиторов из MS Excel в указанную очередь
    ''' </summary>
    Public Sub ImportCreditors(ByVal queue As Byte, ByVal part As Byte)
        ' Public entry point, so this permission check also covers callers that bypass DoCommand.
        Try
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Create)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        'проверяем право редактирования процедуры
        Dim procState As ValidationState = LicenseManager3.GetProcedureState(Me.AMAState.ManProcId)
        If procState = ValidationState.ReadOnlyState Then
            ' Uses the shared ShowOwned helper here, whereas NewStatement and NewBaseStatement
            ' construct ProcedureReadOnlyDialog directly.
            ProcedureReadOnlyDialog.ShowOwned(Me.AMAState.MainForm)
            Return
        End If
        If procState = ValidationState.WarningState Then
            Alert.Warning(AMAState.MainForm, OBVEVO.Common.Settings.Instance.ProcedureWarningOnlyMessage)
        End If

        ' The user must confirm even after the permission and licence gates, since the prompt
        ' warns that import replaces the existing claims in the chosen queue. Answering No leaves
        ' the data unchanged.
        If Not Alert.YesNo(Me.AMAState.MainForm, "ВНИМАНИЕ! Импорт требований кредиторов приведет к стиранию всех текущих требований в указанной очереди. Используйте «холостой» режим для предварительной проверки." & vbCrLf & "Продолжить операцию?") Then
            Return
        End If

        ' Queue and part are widened to Long for the import form; 0 and 0 come from
        ' "ImportAllQueues".
        Dim form As New OBVEVO.Interop.FormCreditorImport(AMAState.ManProcId, CLng(queue), CLng(part), Me.AMAState.IsBuilderDeptor)
        If form.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' After a successful import the log file written by the form is shown, then the
            ' statistic is sent, then the grid is refreshed. CType throws if the application
            ' controller is not a MainController.
            Dim logForm As New OBVEVO.Common.FormViewLog("Импорт требований кредиторов из MS Excel", form.LogFileName, True)
            logForm.ShowDialog()

            'отправка статистики в Datamart
            Dim appController = CType(AMABaseController.Instance, MainController)
            appController.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ImportCreditorClaimsFromExcel, Nothing)

            DoCommand("Refresh")
        End If
    End Sub

    Private Sub CheckRegistry()
        Try
            ' Checks the Update operation rather than Create. When called through DoCommand, the
            ' Create check has already passed, so both permissions are needed in ProPlus.
            If (Common.g_IsProPlus AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(
                    Global.CreditorClaims.WorkspaceState.CurrentUser, MyBase.AMAState.ProjectGroup, AppCommands.CommonEmployer.Update)) Then

                Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                Return
            End If
        Catch ex As Exception
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
            Return
        End Try

        ' The report builder runs the validation synchronously and writes a log. Its path is then
        ' shown in a log viewer owned by the registry view, which must be a Form for the
        ' DirectCast to succeed.
        Dim validator As New Global.Reporting.ReportBuilder2(Me.AMAState.ManProcId)
        validator.Run()
        Dim logForm As New OBVEVO.Common.FormViewLog("Проверка реестра на ошибки", validator.GetLogFilePath(), True)
        logForm.ShowDialog(DirectCast(Me.AMAState.View, Form))
    End Sub

    ''' <summary>
    ''' Shared helper used by the history export. It casts with CType, so unlike NewBaseStatement it
    ''' throws when the application controller is not a MainController.
    ''' </summary>
    Private Shared Sub DoSendStatisticToDatamart(ByVal section As Interop.Datamart.DMStatisticSections)
        'отправка статистики в Datamart
        Dim appController = CType(UIBase.AMABaseController.Instance, MainController)
        appController.DoSendStatisticToDatamart(section, Nothing)
    End Sub

    ''' <summary>
    ''' Shared action definitions for the registry toolbar. The command string in each action is the
    ''' name DoCommand, EnabledCommand and CheckedCommand switch on, so renaming one breaks its
    ''' dispatch. All instances are Shared and therefore common to every controller.
    ''' </summary>
    Public Class RegistryActions
        ''' <summary>
        ''' печать реестра требований
        ''' </summary>
        Public Shared PrintRegistryAction As UIBase.Action = New ActionToolbar("PrintRegistry", "Печать реестра", "TPrint.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Свойства требования
        ''' </summary>
        Public Shared ClaimPropsAction As UIBase.Action = New UIBase.Action("ClaimProps", "Свойства", "TOpenInfo.png")

        ''' <summary>
        ''' Удаление требования
        ''' </summary>
        Public Shared DeleteClaimAction As UIBase.Action = New ActionToolbar("DelClaim", "Удалить", "TDelete.png") With {.IsVisibleText = True}

        ''' <summary>
        ''' Клонирование законченного требования (без дубл. кф)
        ''' </summary>
        Public Shared CloneClaimAction As UIBase.Action = New ActionToolbar("CloneClaim", "Клонировать", "TCopy.png") With {.IsVisibleText = True}


        ''' <summary>
        ''' Сделать совместным требованием
        ''' </summary>
        Public Shared SetClaimGroupAction As UIBase.Action = New UIBase.Action("SetClaimGroup", "Сделать совместным требованием", String.Empty)

        ''' <summary>
        ''' Перенесение требований в другую очереь
        ''' </summary>
        Public Shared MoveDraftsAction As UIBase.Action = New UIBase.Action("MoveDraftToOtherQueue", "Перенести черновики в другую очередь/часть очереди", String.Empty)

        Public Shared MoveClaimWithReasonAction As UIBase.Action = New UIBase.Action("MoveClaimToOtherQueueWithReason", "Перенести в другую очередь/часть очереди", String.Empty)
        Public Shared MoveToFirstQueueAction As UIBase.Action = New UIBase.Action("MoveClaimToFirstQueue", "Перенести в первую очередь", String.Empty)
        Public Shared MoveToSecondQueueAction As UIBase.Action = New UIBase.Action("MoveClaimToSecondQueue", "Перенести во вторую очередь", String.Empty)
        Public Shared MoveToThirdQueueAction As UIBase.Action = New UIBase.Action("MoveClaimToThirdQueue", "Перенести в третью очередь", String.Empty)
        Public Shared MoveToFourthQueueAction As UIBase.Action = New UIBase.Action("MoveClaimToFourthQueue", "Перенести в четвёртую очередь", String.Empty)
        Public Shared MoveToOtherPartAction As UIBase.Action = New UIBase.Action("MoveClaimToOtherPart", "Перенести в другую часть очереди", String.Empty)


        ''' <summary>
        ''' Lazily filled caches for the two kinds of "new claim" menu; Physical and Standart kinds
        ''' both use the standard one.
        ''' </summary>
        Public Shared NewClaimMenuStandard As Action = Nothing
        Public Shared NewClaimMenuBuilder As Action = Nothing
        ''' <summary>
        ''' If the cache for the requested kind is empty, both menus are built and cached at once.
        ''' Then the one matching the kind is returned. Later calls return the same cached object
        ''' for each kind.
        ''' </summary>
        Public Shared Function GetNewClaimMenu(kind As ReportKind) As Action
            Dim action As Action = NewClaimMenuStandard

            If kind = ReportKind.Builder Then
                action = NewClaimMenuBuilder
            End If

            If action Is Nothing Then

                NewClaimMenuBuilder = New ActionToolbar("NewClaimMenu", "Зарегистрировать требование", "TAddButton.png", ActionTypes.Menu,
                                                                BuildNewClaimItems(ReportKind.Builder)) With
                                                                {.IsAdd = True, .IsVisibleText = True}

                NewClaimMenuStandard = New ActionToolbar("NewClaimMenu", "Зарегистрировать требование", "TAddButton.png", ActionTypes.Menu,
                                                                BuildNewClaimItems(ReportKind.Standart)) With
                                                                {.IsAdd = True, .IsVisibleText = True}

                If kind = ReportKind.Builder Then
                    action = NewClaimMenuBuilder
                Else
                    action = NewClaimMenuStandard
                End If
            End If

            Return action
        End Function

        ''' <summary>
        ''' Очереди для меню локально. строки
        ''' </summary>
        Public Shared Function BuildNewClaimItems(kind As ReportKind) As Action()

            ' Item i of the command names is labelled from row i of the queue-key table, so both
            ' tables from MenuCommandNames must list queues in the same order.
            Dim kodquest = MenuCommandNames.GetNewClaimItems(kind)


            Dim indexObjectParts As Byte(,) = MenuCommandNames.GetQueueKeys(kind)

            Dim len As Integer
            Dim isBuilderDeptor As Boolean = (kind = ReportKind.Builder)
            If isBuilderDeptor Then
                len = 11
            Else
                len = 7
            End If

            ' A VB array bound is the upper index, so len 7 gives 8 slots and len 11 gives 12. The
            ' loop fills one slot per command name, from slot 0 onward.
            Dim menuItems = New Action((len)) {}

            Dim n = 0

            For Each item In kodquest
                menuItems(n) = New Action(item, StringUtils.CreditorQueueName2(indexObjectParts(n, 0), indexObjectParts(n, 1), isBuilderDeptor))
                n += 1
            Next

            Return menuItems
        End Function

        Public Shared DistributeMenuStandard As Action = Nothing
        Public Shared DistributeMenuBuilder As Action = Nothing
        ''' <summary>
        ''' Builds and caches one distribute menu per kind, with labels taken from the queue-key
        ''' rows at the same index as each command name. The array bound is Length - 1, so it has
        ''' exactly one slot per command.
        ''' </summary>
        Public Shared Function GetDistributeMenu(kind As ReportKind) As Action
            Dim action As Action = DistributeMenuStandard
            Dim isBuilderDeptor As Boolean = (kind = ReportKind.Builder)

            If isBuilderDeptor Then
                action = DistributeMenuBuilder
            End If

            If action Is Nothing Then
                Dim kodquest = MenuCommandNames.GetDistributeItems(kind)

                Dim indexObjectParts As Byte(,) = MenuCommandNames.GetQueueKeys(kind)

                Dim menuItems = New Action((kodquest.Length - 1)) {}

                Dim n = 0

                For Each item In kodquest
                    menuItems(n) = New Action(item,
                            StringUtils.CreditorQueueName2(indexObjectParts(n, 0),
                            indexObjectParts(n, 1), isBuilderDeptor))
                    n += 1
                Next

                action = New UIBase.Action("DistributeMenu", "Распределить сумму", String.Empty, UIBase.ActionTypes.Menu, menuItems)

                If isBuilderDeptor Then
                    DistributeMenuBuilder = action
                Else
                    DistributeMenuStandard = action
                End If
            End If

            Return action
        End Function

        Public Shared UnusedAction As Action = Nothing

        ''' <summary>
        ''' A new "Ещё" toolbar is created on every call, but its distribute and import submenus
        ''' come from the per-kind caches, and the other items are the shared actions.
        ''' </summary>
        Public Shared Function GetOtherMenu(kind As ReportKind) As Action

            If kind = ReportKind.Builder Then
                Return New UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, UIBase.ActionTypes.Menu,
                                                New UIBase.Action() {GetDistributeMenu(kind), MoveDraftsAction, GetImportMenu(kind), CheckRegistryAction, RegistryReportAction}) With {.IsVisibleText = True}
            Else
                Return New UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, UIBase.ActionTypes.Menu,
                                                New UIBase.Action() {GetDistributeMenu(kind), MoveDraftsAction, GetImportMenu(kind), CheckRegistryAction, RegistryReportAction}) With {.IsVisibleText = True}
            End If

        End Function

        ''' <summary>
        ''' Returns a new toolbar wrapping the single shared move-with-reason action on every call.
        ''' </summary>
        Public Shared Function GetMoveWithReasonMenu(kind As ReportKind) As Action
            If kind = ReportKind.Builder Then
                Return New UIBase.ActionToolbar("MoveClaimWithReasonMenu", "Перенос на основании определения/закона", String.Empty, UIBase.ActionTypes.Menu, New UIBase.Action() {MoveClaimWithReasonAction}) With {.IsVisibleText = True}
            Else
                Return New UIBase.ActionToolbar("MoveClaimWithReasonMenu", "Перенос на основании определения/закона", String.Empty, UIBase.ActionTypes.Menu, New UIBase.Action() {MoveClaimWithReasonAction}) With {.IsVisibleText = True}
            End If
        End Function

        ''' <summary>
        ''' Returns a new toolbar on every call. It holds the move-to-other-part action followed by
        ''' the four fixed move-to-queue actions.
        ''' </summary>
        Public Shared Function GetMoveWithoutReasonMenu(kind As ReportKind) As Action
            If kind = ReportKind.Builder Then
                Return New UIBase.ActionToolbar("MoveClaimWithoutReasonMenu", "Перенос без определения", String.Empty, UIBase.ActionTypes.Menu, New UIBase.Action() {MoveToOtherPartAction, MoveToFirstQueueAction, MoveToSecondQueueAction, MoveToThirdQueueAction, MoveToFourthQueueAction}) With {.IsVisibleText = True}
            Else
                Return New UIBase.ActionToolbar("MoveClaimWithoutReasonMenu", "Перенос без определения", String.Empty, UIBase.ActionTypes.Menu, New UIBase.Action() {MoveToOtherPartAction, MoveToFirstQueueAction, MoveToSecondQueueAction, MoveToThirdQueueAction, MoveToFourthQueueAction}) With {.IsVisibleText = True}
            End If
        End Function

        ''' <summary>
        ''' Creditor-section variant of the "Ещё" menu: creditor card, the cached import menu for
        ''' the kind, and the registry check.
        ''' </summary>
        Public Shared Function GetCreditorOtherMenu(kind As ReportKind) As Action
            Return New UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, UIBase.ActionTypes.Menu, New UIBase.Action() {CreditorCardAction, GetImportMenu(kind), CheckRegistryAction}) With {.IsVisibleText = True}
        End Function

        ''' <summary>
        ''' Получение нового заявления
        ''' </summary>
        Public Shared NewStatementAction As UIBase.Action = New ActionToolbar("NewStatement", "Заявление", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        Public Shared NewClaimAction As UIBase.Action = New ActionToolbar("NewClaim", "Требование", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}

        ''' <summary>
        ''' Открывает форму массового погашения требований кредиторов 
        ''' </summary>
        Public Shared MassRepaymentAction As Action = New ActionToolbar("MassRepaymentClaims", "Погасить") With {.IsAdd = True, .IsPrintPlus = False, .IsVisibleText = True}

        ''' <summary>
        ''' These three items form the Excel export submenu below. Their command names match the
        ''' Case labels in DoCommand, except "GridReport", which DoCommand passes on to the base
        ''' controller.
        ''' </summary>
        Public Shared GridReportAction As UIBase.Action = New UIBase.Action("GridReport", "Список требований", String.Empty)
        Public Shared ExportHistoryAction As Action = New Action("ExportExcelHistoryList", "Список погашений", String.Empty)
        Public Shared ExportCreditorsAction As Action = New Action("ExportExcelCreditorList", "Список кредиторов", String.Empty)

        Public Shared ExportExcelMenuAction As ActionToolbar = New ActionToolbar("MenuExportExcel", "Экспорт в MS Excel", String.Empty, ActionTypes.Menu, New Action() {GridReportAction, ExportHistoryAction, ExportCreditorsAction}) With {.IsVisibleText = True}

        ''' <summary>
        ''' Требование
        ''' </summary>
        Public Shared OpenEfrsbNoticeAction As UIBase.Action = New UIBase.Action(
            "OpenEfrsbDemandPropsForCreditorStatement", "Подать объявление о получении требования", String.Empty)

        Public Shared CreditorPropsAction As UIBase.Action = New UIBase.Action("CreditorProps", "Свойства", "TOpenInfo.png")
        Public Shared DeleteCreditorAction As UIBase.Action = New ActionToolbar("DelCreditor", "Удалить", "TDelete.png") With {.IsVisibleText = True}
        Public Shared CreditorCardAction As UIBase.Action = New UIBase.Action("CreditorCard", "Карта кредитора", String.Empty)

        ''' <summary>
        ''' Lazily filled import-menu caches; Physical and Standart kinds share the standard one.
        ''' </summary>
        Public Shared ImportMenuStandard As UIBase.Action = Nothing
        Public Shared ImportMenuBuilder As UIBase.Action = Nothing

        ''' <summary>
        ''' Import item i is labelled from queue-key row i, the same row DoCommand later uses to
        ''' pick queue and part. So this menu and the dispatch in DoCommand must read the same
        ''' tables for the same kind.
        ''' </summary>
        Public Shared Function GetImportMenu(kind As ReportKind) As UIBase.Action
            Dim action = ImportMenuStandard
            Dim isBuilderDeptor = (kind = ReportKind.Builder)
            If isBuilderDeptor Then
                action = ImportMenuBuilder
            End If

            If action Is Nothing Then
                Dim kodquest = MenuCommandNames.GetImportItems(kind)


                Dim indexObjectParts As Byte(,) = MenuCommandNames.GetQueueKeys(kind)

                ' The bound equals Length, which gives Length + 1 slots: one per queue command
                ' plus a final slot that holds the "ImportAllQueues" item.
                Dim items = New UIBase.Action((kodquest.Length)) {}

                Dim n = 0

                For Each item In kodquest
                    items(n) = New UIBase.Action(item, StringUtils.CreditorQueueName2(indexObjectParts(n, 0), indexObjectParts(n, 1), isBuilderDeptor))
                    n += 1
                Next

                items(kodquest.Length) = New Action("ImportAllQueues", "Все очереди", String.Empty)

                action = New UIBase.Action("ImportMenu", "Импорт требований", String.Empty, UIBase.ActionTypes.Menu, items)

                If isBuilderDeptor Then
                    ImportMenuBuilder = action
                Else
                    ImportMenuStandard = action
                End If
            End If

            Return action
        End Function

        Public Shared CheckRegistryAction As UIBase.Action = New UIBase.Action("CheckRegistry", "Проверить реестр на ошибки", String.Empty)
        ''' <summary>
        ''' The two section actions are Checked-type actions. CheckedCommand compares their command
        ''' names with AMAState.RegistryClaimSectionKey to decide which one shows as checked.
        ''' </summary>
        Public Shared ClaimSectionAction As UIBase.Action = New UIBase.Action("RegistryClaimSection", "Список по требованиям", "claim-list.png", UIBase.ActionTypes.Checked)
        Public Shared CreditorSectionAction As UIBase.Action = New UIBase.Action("RegistryCreditorSection", "Список по кредиторам", "creditor-list.png", UIBase.ActionTypes.Checked)


        Public Shared RegistryReportAction As UIBase.Action = New UIBase.Action("RegistryReportForAU", "Формирование реестра", String.Empty)

    End Class

#Region "Actions group"
    ''' <summary>
    ''' Returns a new empty array on every read, so the registry contributes no side-panel action
    ''' groups.
    ''' </summary>
    Public Shared ReadOnly Property PanelActions() As ActionNode()
        Get
            Return New ActionNode() {}
        End Get
    End Property
#End Region

#Region "Reports"
    ''' <summary>
    ''' Colection print documents
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions() As UIBase.Action()
        Get
            ' The print area offers only the Excel export menu; its three items are routed by
            ' DoCommand, two of them to the export handlers above.
            Return New UIBase.Action() {RegistryActions.ExportExcelMenuAction}
        End Get
    End Property


#End Region

End Class
End Namespace
