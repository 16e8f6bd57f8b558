' Sets up the supporting records and folders for a newly registered procedure, and hosts the
' browser-based dialog shown when registration finishes. ProcedureInfrastructure loads the
' manager-procedure row for the ManProcId held in the shared TempRecordsContainer. It then creates
' action statuses and appointments, a folder tree on disk, and, when ProcedureForPhysical returns
' False, monthly fee claims in the creditor registry. ProcedureFinishForm exposes its members to
' the hosted page. Each button handler stores an action string from ProcedureFinishActions and
' closes the dialog with OK, and the caller then reads ResultAction to decide what to open next.
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports GARTARO.Data.CS.ProcedureRegister.Model
Imports OBVEVO.WebForms

Namespace CreditorClaims

Public Class ProcedureInfrastructure

    Private Shared Log As ILog = LogManager.GetLogger(GetType(ProcedureInfrastructure))

    ''' <summary>
    ''' Subfolders created under the procedure folder; folders that already exist are left alone.
    ''' </summary>
    Private defaultFolder() As String = {"Общие", "Корреспонденция",
        "Договоры", "Приказы", "Исковые заявления", "Торги", "Собрания кредиторов", "Комитет кредиторов",
        "Собрания работников", "Отчеты", "Инвентаризация"}

    ''' <summary>
    ''' Supplies ManProcId, so it must identify an existing manager procedure before
    ''' InitializeProcedure runs.
    ''' </summary>
    Private ReadOnly g_TempRecordsContainer As TempRecordsContainer

    Public Sub New(container As TempRecordsContainer)
        Me.g_TempRecordsContainer = container
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order, and an exception stops the remaining steps and is only logged.
    ''' CreateKad handles its own errors, so a failure there does not prevent folder creation.
    ''' </summary>
    Public Sub InitializeProcedure()
        Try
            ' Uses the first row returned; if none exists the index throws, and the error ends up
            ' in the log.
            Dim r_ManagerProcedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(Me.g_TempRecordsContainer.ManProcId).ManagerProcedure(0)
            CreateKad(r_ManagerProcedure)
            CreateFolder(r_ManagerProcedure)

            If (ProcedureForPhysical(r_ManagerProcedure.procedure_id)) = False Then
                CreatePayRequirements(r_ManagerProcedure)
            End If

        Catch ex As Exception
            Log.ErrorFormat("Ошибка при создании инфраструктуры для процедуры: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derives the fee period from assigned_manager_resolute, falling back to procedure_start, and
    ''' ends it at procedure_finish. A missing date keeps the DateTime default, so with both dates
    ''' null the range collapses into one month and no claim is created.
    ''' </summary>
    Private Sub CreatePayRequirements(managerProcedure As ManagerProcedureDS.ManagerProcedureRow)

        Dim _from As DateTime
        Dim _to As DateTime
        If managerProcedure.Isassigned_manager_resoluteNull() = False Then
            _from = managerProcedure.assigned_manager_resolute
        Else
            If managerProcedure.Isprocedure_startNull() = False Then
                _from = managerProcedure.procedure_start
            End If
        End If

        If managerProcedure.Isprocedure_finishNull() = False Then
            _to = managerProcedure.procedure_finish
        End If

        ' Claims are created only when start and finish fall in different months.
        If (_from.Year <> _to.Year) OrElse (_from.Month <> _to.Month) Then
            Dim manager As ManagerDS = ManagerBO.GetById(managerProcedure.manager_id)
            ' Finds the manager's contact by INN, doubling single quotes so the value stays valid
            ' inside the filter string.
            Dim contacts As ContactDS.ContactDataTable = ContactBO.GetAll(String.Format("inn = '{0}'", Replace(manager.Manager(0).inn, "'", "''")), Nothing).Contact()
            Dim contact As ContactDS.ContactRow
            ' When no contact has that INN, one is built from the manager record and logged
            ' against this procedure.
            If contacts.Rows.Count = 0 Then
                Dim tr As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim contactDs As ContactDS = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(manager.Manager(0), tr), tr)
                contact = contactDs.Contact(0)
                ContactController.AddLogsForDataSet(contactDs, "Создана запись ", Me.g_TempRecordsContainer.ManProcId, Nothing)
            Else
                contact = contacts(0)
            End If

            Try
                ' Whole months between the two ends get the full fee, and the first and last
                ' months are prorated by day.
                For Each month As Date In Util.GetMonthsBetweenTwoDate(_from, _to)
                    If ((month.Year <> _from.Year) OrElse (month.Month <> _from.Month)) AndAlso ((month.Year <> _to.Year) OrElse (month.Month <> _to.Month)) Then
                        ' Every claim goes to part 0 and group 11, and a null managerfee counts as
                        ' 0.
                        CreateCurrentRequirement(contact, 0, 11, managerProcedure, month, CDbl(CDec(IIf(managerProcedure.IsmanagerfeeNull() = False, managerProcedure.managerfee, 0))), _to)
                    Else
                        Dim toSum As Decimal
                        If month.Year = _from.Year AndAlso month.Month = _from.Month Then
                            ' The first month counts days from the start day through month end,
                            ' inclusive. For example, a fee of 30000 starting 10 March gives 30000
                            ' / 31 * 22 = 21290.32.
                            toSum = (CDec(IIf(managerProcedure.IsmanagerfeeNull() = False, managerProcedure.managerfee, 0)) / Date.DaysInMonth(month.Year, month.Month) * (Date.DaysInMonth(_from.Year, _from.Month) - _from.Day + 1))
                        Else
                            ' The last month counts days before the finish day, excluding it. For
                            ' example, a fee of 30000 finishing 15 June gives 30000 / 30 * 14 =
                            ' 14000.
                            toSum = (CDec(IIf(managerProcedure.IsmanagerfeeNull() = False, managerProcedure.managerfee, 0)) / Date.DaysInMonth(month.Year, month.Month) * (_to.Day - 1))
                        End If
                        ' Skips the last month when the finish falls on day 1, since its prorated
                        ' sum would be zero. The first month always passes this test because it
                        ' differs from the finish month.
                        If (month.Year <> _to.Year) OrElse (month.Month <> _to.Month) OrElse (_to.Day <> 1) Then
                            CreateCurrentRequirement(contact, 0, 11, managerProcedure, month, CDbl(toSum), _to)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' An error shows an alert and abandons the months not yet processed.
                Alert.Error("Ошибка при создании текущего требования", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds one claim and, if the contact has no registry entry yet, a registry row in the same
    ''' DataSet, then saves both through CreditorClaimBO.Create within tr.
    ''' </summary>
    Private Sub CreateCurrentRequirement(contact As ContactDS.ContactRow,
                                         part As Byte,
                                         group_title As Byte,
                                         magaerProcedure As ManagerProcedureDS.ManagerProcedureRow,
                                         monthDate As Date,
                                         claimSum As Double,
                                         dateEnd As Date)
        Dim tr As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
        Dim creditorRegistryDs = New CreditorRegistryDS()
        Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow
        creditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditorRegistryDs)
        creditorClaimRow._contact_id = contact.contact_id
        ' In the finish month the claim is dated at the finish date; otherwise it uses the last
        ' day of the month, e.g. February 2024 gives 29 February.
        If dateEnd.Year = monthDate.Year AndAlso dateEnd.Month = monthDate.Month Then
            creditorClaimRow.claim_date = dateEnd
        Else
            creditorClaimRow.claim_date = New Date(monthDate.Year, monthDate.Month, Date.DaysInMonth(monthDate.Year, monthDate.Month))
        End If

        creditorClaimRow.include = True
        creditorClaimRow.manproc_id = magaerProcedure.manproc_id
        creditorClaimRow.claim_sum = CDec(claimSum)
        creditorClaimRow._part = part
        creditorClaimRow._name = contact.ContactFullName
        ' Line and claim numbers are taken per procedure, group and part inside the same
        ' transaction as the insert.
        creditorClaimRow.number_line = CreditorClaimBO.GetNextNumberLine(magaerProcedure.manproc_id, group_title, part, Guid.Empty, tr)
        creditorClaimRow.claim_no = CreditorClaimBO.GetNextNumber(magaerProcedure.manproc_id, Guid.Empty, group_title, tr)

        Dim procedure As ProcedureDS.ProcedureRow
        procedure = ProcedureBO.GetById(magaerProcedure.procedure_id, tr).Procedure.Item(0)
        ' A commitment label is set only when the procedure has a parent, chosen by parent type.
        ' Unlisted types get the same label as competitive proceedings.
        If Not procedure.Isparent_idNull Then

            Dim commitment As String = String.Empty
            Select Case procedure.parent_id
                Case GetGuid(ManagerProcedureType.ObservationNew)
                    commitment = "Вознаграждение временного управляющего"
                Case GetGuid(ManagerProcedureType.CompetitiveProceedingsNew), GetGuid(ManagerProcedureType.AbsentDebtorNew)
                    commitment = "Вознаграждение конкурсного управляющего"
                Case GetGuid(ManagerProcedureType.DebtRestructuring), GetGuid(ManagerProcedureType.PropertyRealization)
                    commitment = "Вознаграждение финансового управляющего"
                Case GetGuid(ManagerProcedureType.ExternalManagementNew)
                    commitment = "Вознаграждение внешнего управляющего"
                Case Else
                    commitment = "Вознаграждение конкурсного управляющего"
            End Select
            creditorClaimRow.commitment = commitment
        End If

        'Добавляем заявку в реестр.
        CreditorRegistryBO.GetByCreditor(magaerProcedure.manproc_id, group_title, part, creditorClaimRow._contact_id, creditorRegistryDs, False, tr)
        ' The lookup fills creditorRegistryDs with this contact's entry for the group and part. A
        ' new entry takes the next creditor number and uses the claim date as date_in.
        If creditorRegistryDs.CreditorRegistry.Count = 0 Then
            Dim creditorRegistryRow As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(creditorRegistryDs)
            creditorClaimRow.registry_id = creditorRegistryRow.registry_id
            creditorRegistryRow.manproc_id = magaerProcedure.manproc_id
            creditorRegistryRow.queue = group_title
            creditorRegistryRow.part = part
            creditorRegistryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(magaerProcedure.manproc_id, contact.contact_id, tr)
            creditorRegistryRow.number_line = CreditorRegistryBO.GetNextNumberLine(magaerProcedure.manproc_id, group_title, part, Guid.Empty, tr)
            creditorRegistryRow.contact_id = contact.contact_id
            creditorRegistryRow.date_in = creditorClaimRow.claim_date
            creditorRegistryDs.CreditorRegistry.AddCreditorRegistryRow(creditorRegistryRow)
        Else
            creditorClaimRow.registry_id = creditorRegistryDs.CreditorRegistry(0).registry_id
        End If
        ' The claim is stored without a reference to another claim.
        creditorClaimRow.Setclaim_ref_idNull()
        ' Index 0 is valid in both branches because a new registry row was already added to the
        ' table.
        creditorClaimRow._queue = creditorRegistryDs.CreditorRegistry(0).queue
        creditorRegistryDs.CreditorClaim.AddCreditorClaimRow(creditorClaimRow)
        CreditorClaimBO.Create(creditorRegistryDs, "", tr)
    End Sub

    ''' <summary>
    ''' Action statuses are committed in their own transaction before the manager-debtor link and
    ''' appointments are created. Errors here are caught and never reach InitializeProcedure.
    ''' </summary>
    Private Sub CreateKad(r_managerProcedure As ManagerProcedureDS.ManagerProcedureRow)
        Dim tr As IDbTransaction = Nothing
        Try
            tr = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Dim dsProcedureAction = ActionBO.GetByProcedureId(r_managerProcedure.procedure_id, tr)
            ActionStatusBO.InsertActionStatuses(tr, dsProcedureAction, r_managerProcedure.manproc_id)
            tr.Commit()

            If Common.g_IsEnterprise Then
                Dim managerdeptorId As Guid = r_managerProcedure.manager_id
                Dim deptorId As Guid = r_managerProcedure.deptor_id
                ' Checks first so the same manager-debtor pair is linked only once.
                If ManagerDeptorBO.IsExist(managerdeptorId, deptorId, Nothing) = False Then
                    ManagerDeptorBO.Create(managerdeptorId, deptorId, Nothing)
                End If
            End If

            AppointmentBO.CreateAppointmentsByManProc(r_managerProcedure, dsProcedureAction, WorkspaceState.CurrentUser, Nothing)
        Catch ex As Exception
            tr.Rollback()
        End Try
    End Sub


    'Создает необходимый набор папок для заведенной процедуры
    Private Sub CreateFolder(r_ManagerProcedure As ManagerProcedureDS.ManagerProcedureRow)
        Dim managerId As Guid = r_ManagerProcedure.manager_id
        Dim deptorId As Guid = r_ManagerProcedure.deptor_id
        Dim procedureId As Guid = r_ManagerProcedure.procedure_id
        Dim manProcId As Guid = r_ManagerProcedure.manproc_id

        ' The path is built from the manager, debtor and procedure ids. Only missing directories
        ' are created, so repeating the call leaves existing content untouched.
        Dim path As String = FileStorageBO.GetProcedureFolderPath(managerId, deptorId, procedureId, Nothing)

        If Not IO.Directory.Exists(path) Then
            IO.Directory.CreateDirectory(path)
        End If

        For Each folder As String In defaultFolder
            Dim fullPath As String = IO.Path.Combine(path, folder)
            If Not IO.Directory.Exists(fullPath) Then
                IO.Directory.CreateDirectory(fullPath)
            End If
        Next
        ' The correspondence folder is created by a separate call keyed by manproc_id.
        FileStorageBO.CreateCorespondenceFolder(manProcId, Nothing)
    End Sub
End Class

''' <summary>
''' COM visibility lets script in the hosted page call the IProcedureRegisterFinishExternal members
''' below.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureFinishForm
    Inherits WebBrowserFormBase
    Implements Interfaces.IProcedureRegisterFinishExternal
    ''' <summary>
    ''' Stays ActionNone unless a button handler changes it; ReadyCloseForm also returns None, but
    ''' with an OK result.
    ''' </summary>
    Public ResultAction As String = ProcedureFinishActions.ActionNone
    Public Caption As String
    Public ProcessId As Guid
    ''' <summary>
    ''' Handed to the page unchanged, apart from JSON encoding, through GetViewContent.
    ''' </summary>
    Private ReadOnly g_BinaryData As String
    Private ReadOnly g_procedureId As Guid

    ''' <summary>
    ''' Layout is set before the data is stored, and the page is loaded only on the Load event.
    ''' </summary>
    Public Sub New(ByVal binaryData As String, ByVal procedureId As Guid)
        Initialize()
        g_BinaryData = binaryData
        g_procedureId = procedureId
        AddHandler Me.Load, AddressOf OnFormLoad
    End Sub

    Public Sub ShowDebtorPropertyForm() Implements Interfaces.IProcedureRegisterFinishExternal.ShowDebtorPropertyForm
        ResultAction = ProcedureFinishActions.ActionShowDebtorProperty
        DialogResult = DialogResult.OK
    End Sub

    Public Sub ShowProcedurePropertyForm() Implements Interfaces.IProcedureRegisterFinishExternal.ShowProcedurePropertyForm
        ResultAction = ProcedureFinishActions.ActionShowProcedureProperty
        DialogResult = DialogResult.OK
    End Sub

    Public Sub ShowPacketRequest() Implements Interfaces.IProcedureRegisterFinishExternal.ShowPacketRequest
        ResultAction = ProcedureFinishActions.ActionShowPacketGenerate
        DialogResult = DialogResult.OK
    End Sub

    Public Sub ReadyCloseForm() Implements Interfaces.IProcedureRegisterFinishExternal.ReadyCloseForm
        ResultAction = ProcedureFinishActions.ActionNone
        DialogResult = DialogResult.OK
    End Sub

    Public Sub PrepareFedresursMessage() Implements Interfaces.IProcedureRegisterFinishExternal.PrepareFedresursMessage
        ResultAction = ProcedureFinishActions.ActionPrepareFedresursMessage
        DialogResult = DialogResult.OK
    End Sub

    Public Function GetViewName() As String Implements Interfaces.IProcedureRegisterFinishExternal.GetViewName
        Return "finish"
    End Function

    Public Function GetViewContent() As String Implements Interfaces.IProcedureRegisterFinishExternal.GetViewContent
        ' Serializing a string yields a quoted, escaped JSON string literal, so the page must
        ' parse it to get the text.
        Return (New System.Web.Script.Serialization.JavaScriptSerializer()).Serialize(g_BinaryData)
    End Function
    Private Sub Initialize()
        SuspendLayout()
        MaximizeBox = False
        MinimizeBox = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Text = "Завершение регистрации процедуры"
        ' Fixed 600x550 dialog, scaled by DPI relative to 96.
        ClientSize = New Size(600, 550)
        Size = New Size(600, 550)
        AutoScaleMode = AutoScaleMode.Dpi
        AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        ResumeLayout(False)
    End Sub
    Public Sub OnFormLoad(sender As Object, e As EventArgs)
        ' After navigation, input elements get a context menu and the window title is sent as the
        ' screen name.
        Me.WebBrowser.Navigate(Helpers.PathHelper.GetPath("CreateProcedure/index.finish.html"))
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Text)
    End Sub

    Public Function IsProcedureWithPacketRequest() As Boolean Implements Interfaces.IProcedureRegisterFinishExternal.IsProcedureWithPacketRequest
        Return ProcedureWithPacketRequest(g_procedureId)
    End Function

    ''' <summary>
    ''' Returns True for five procedure types, compared against g_procedureId.
    ''' </summary>
    Public Function IsProcedureWithFedresursButton() As Boolean Implements Interfaces.IProcedureRegisterFinishExternal.IsProcedureWithFedresursButton
        Select Case g_procedureId
            Case GetGuid(ManagerProcedureType.CompetitiveProceedingsNew), GetGuid(ManagerProcedureType.AbsentDebtorNew), GetGuid(ManagerProcedureType.PropertyRealization), GetGuid(ManagerProcedureType.DebtRestructuring), GetGuid(ManagerProcedureType.DeceasedDebtor)
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class

''' <summary>
''' String codes the finish dialog returns through ResultAction.
''' </summary>
Public Class ProcedureFinishActions
    Public Const ActionNone As String = "None"
    Public Const ActionRegisterFinish As String = "RegisterFinish"
    Public Const ActionShowDebtorProperty As String = "ShowDebtorProperty"
    Public Const ActionShowProcedureProperty As String = "ShowProcedureProperty"
    Public Const ActionShowPacketGenerate As String = "ShowPacketGenerate"
    Public Const ActionPrepareFedresursMessage As String = "PrepareFedresursMessage"
End Class

End Namespace
