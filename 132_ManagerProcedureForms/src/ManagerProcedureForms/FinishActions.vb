' Sets up the working infrastructure for a newly registered manager procedure and defines the
' action codes used when its finish dialog closes. ProcedureInitializer loads the procedure row by
' the id held in the temp-records container. It then runs three steps in order: it records action
' statuses and appointments, creates the procedure's folder tree on disk, and, unless
' ProcedureForPhysical returns true, books the manager's fee as monthly creditor claims against a
' contact matching the manager's INN. Each database step opens its own transaction on the shared
' DB.g_Connection, and any error that escapes these steps is logged rather than raised.
Imports OBVEVO.Common
Imports OBVEVO.Common.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon

Namespace ManagerProcedureForms
    Public Class ProcedureInitializer
        ''' <summary>
        ''' Supplies the ManProcId that Initialize loads and that contact logs are attributed to.
        ''' </summary>
        Private ReadOnly m_TempRecords As GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer
        Private Shared s_Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureInitializer))

        Public Sub New(tempRecords As GARTARO.Data.CS.ProcedureRegister.Model.TempRecordsContainer)
            m_TempRecords = tempRecords
        End Sub

        Public Sub Initialize()
            Try
                ' Only the first row returned for the id is used; an empty result throws and ends
                ' in the log below.
                Dim TSpouseFolder As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(m_TempRecords.ManProcId).ManagerProcedure(0)
                UpgradeAction(TSpouseFolder)
                CreateFolderStructure(TSpouseFolder)
                ' The fee claims are skipped when ProcedureForPhysical is true; the folder and
                ' action steps run regardless.
                If Not ProcedureForPhysical(TSpouseFolder.procedure_id) Then
                    CreateCurrentDemand(TSpouseFolder)
                End If
            Catch ex As Exception
                s_Log.ErrorFormat("Ошибка при создании инфраструктуры для процедуры: {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Splits the manager fee over the months from the start date to procedure_finish and
        ''' creates one claim per month, with the full fee for inner months and a share by days for
        ''' the first and last. The contact is looked up or created first. Errors while creating
        ''' claims are shown through Alert and stop the remaining months, while errors before that
        ''' point reach Initialize.
        ''' </summary>
        Private Sub CreateCurrentDemand(ByVal TSpouseFolder As ManagerProcedureDS.ManagerProcedureRow)

            Dim dataTimeStart As Date
            Dim dataTimeEnd As Date
            ' The resolution date takes priority over procedure_start; with neither, dataTimeStart
            ' stays Date.MinValue and no claims are made.
            If Not TSpouseFolder.Isassigned_manager_resoluteNull Then
                dataTimeStart = TSpouseFolder.assigned_manager_resolute
            ElseIf Not TSpouseFolder.Isprocedure_startNull Then
                dataTimeStart = TSpouseFolder.procedure_start
            End If

            If Not TSpouseFolder.Isprocedure_finishNull Then
                dataTimeEnd = TSpouseFolder.procedure_finish
            End If

            ' Runs only when start and end fall in different calendar months; a procedure that
            ' starts and ends within one month gets no claims here.
            If dataTimeStart <> Date.MinValue AndAlso (dataTimeStart.Year <> dataTimeEnd.Year OrElse dataTimeStart.Month <> dataTimeEnd.Month) Then
                Dim manager As ManagerDS = ManagerBO.GetById(TSpouseFolder.manager_id)
                ' Single quotes in the INN are doubled so it stays one literal inside the filter
                ' expression.
                Dim cd As ContactDS.ContactDataTable = ContactBO.GetAll(String.Format("inn = '{0}'", Replace(manager.Manager(0).inn, "'", "''")), Nothing).Contact
                Dim contact As ContactDS.ContactRow
                ' When no contact has this INN, one is built from the manager record in its own
                ' transaction and logged against the procedure; otherwise the first match is used.
                If cd.Rows.Count = 0 Then
                    'создаем как контакт
                    Dim transactionRun As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    Dim contactSpouse As ContactDS = Nothing
                    Try
                        contactSpouse = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(manager.Manager(0), transactionRun), transactionRun, Nothing)
                        transactionRun.Commit()
                    Catch
                        transactionRun.Rollback()
                        Throw
                    End Try
                    contact = contactSpouse.Contact(0)
                    ContactController.AddLogsForDataSet(contactSpouse, "Создана запись ", m_TempRecords.ManProcId, Nothing)
                Else
                    contact = cd(0)
                End If

                Try
                    ' Each month date yielded between the two dates is classed as first month,
                    ' last month or in between, comparing year and month only.
                    For Each _Date As Date In Util.GetMonthsBetweenTwoDate(dataTimeStart, dataTimeEnd)
                        If _Date.Year <> dataTimeStart.Year OrElse _Date.Month <> dataTimeStart.Month Then
                            If _Date.Year <> dataTimeEnd.Year OrElse _Date.Month <> dataTimeEnd.Month Then
                                ' An inner month gets the whole fee; part 0 and queue 11 are used
                                ' for every claim made here.
                                CreateClaimOnBasisDate(contact, CByte(0), CByte(11), TSpouseFolder, _Date, CDbl(CDec(IIf(Not TSpouseFolder.IsmanagerfeeNull, TSpouseFolder.managerfee, 0))), dataTimeEnd)
                                Continue For
                            End If
                        End If
                        Dim sum As Decimal
                        If _Date.Year = dataTimeStart.Year AndAlso _Date.Month = dataTimeStart.Month Then
                            ' The first-month share counts the start day itself. Example: a fee of
                            ' 31000 in a 31-day month starting on day 10 gives 31000 / 31 * (31 -
                            ' 10 + 1) = 22000.
                            sum = CDec(IIf(Not TSpouseFolder.IsmanagerfeeNull, TSpouseFolder.managerfee, 0)) / Date.DaysInMonth(_Date.Year, _Date.Month) * (Date.DaysInMonth(dataTimeStart.Year, dataTimeStart.Month) - dataTimeStart.Day + 1)
                        Else
                            ' The last-month share counts only the days before the end day.
                            ' Example: a fee of 30000 in a 30-day month ending on day 15 gives
                            ' 30000 / 30 * 14 = 14000.
                            sum = CDec(IIf(Not TSpouseFolder.IsmanagerfeeNull, TSpouseFolder.managerfee, 0)) / Date.DaysInMonth(_Date.Year, _Date.Month) * (dataTimeEnd.Day - 1)
                        End If
                        ' A last month ending on day 1 has a zero share, so no claim is created
                        ' for it.
                        If _Date.Year <> dataTimeEnd.Year OrElse _Date.Month <> dataTimeEnd.Month OrElse dataTimeEnd.Day <> 1 Then
                            CreateClaimOnBasisDate(contact, CByte(0), CByte(11), TSpouseFolder, _Date, CDbl(sum), dataTimeEnd)
                        End If
                    Next
                Catch ex As Exception
                    Alert.Error("Ошибка при создании текущего требования", ex, Nothing)
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Creates one claim of the given sum inside one transaction. Line and claim numbers are
        ''' taken inside it, and the claim is attached to the creditor's registry entry for this
        ''' queue and part, whether reused or new, before the commit. Any failure rolls back and
        ''' rethrows to the caller.
        ''' </summary>
        Private Sub CreateClaimOnBasisDate(cDebtor As ContactDS.ContactRow, cPart As Byte, cQueue As Byte, manproc As ManagerProcedureDS.ManagerProcedureRow, onByConfig As Date, reditorClaim As Double, _byD As DateTime)

            Dim contractorTransaction As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Try

            Dim creditorClaim As New CreditorRegistryDS
            Dim creditorClaimRow As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditorClaim)
            creditorClaimRow._contact_id = cDebtor.contact_id
            ' A claim in the finish month is dated on the finish date; any other month is dated on
            ' its last day, for example day 30 for a 30-day month.
            If _byD.Year = onByConfig.Year AndAlso _byD.Month = onByConfig.Month Then
                creditorClaimRow.claim_date = _byD

            Else
                creditorClaimRow.claim_date = New Date(onByConfig.Year, onByConfig.Month, Date.DaysInMonth(onByConfig.Year, onByConfig.Month))
            End If
            creditorClaimRow.include = True
            creditorClaimRow.manproc_id = manproc.manproc_id
            creditorClaimRow.claim_sum = CDec(reditorClaim)
            creditorClaimRow._part = cPart
            creditorClaimRow._name = cDebtor.ContactFullName
            creditorClaimRow.number_line = CreditorClaimBO.GetNextNumberLine(manproc.manproc_id, cQueue, cPart, Guid.Empty, contractorTransaction)
            creditorClaimRow.claim_no = CreditorClaimBO.GetNextNumber(manproc.manproc_id, Guid.Empty, cQueue, contractorTransaction)

            'Добавляем нужный commitment
            Dim procRow As ProcedureDS.ProcedureRow = ProcedureBO.GetById(manproc.procedure_id, contractorTransaction, Nothing).Procedure(0)
            ' The commitment text follows the parent procedure type, with unknown types getting
            ' the same text as the competitive-proceedings case; with no parent_id the commitment
            ' stays unset.
            If Not procRow.Isparent_idNull Then
                Dim commit As String = String.Empty
                Select Case procRow.parent_id
                    Case OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.ObservationNew)
                        commit = "Вознаграждение временного управляющего"
                    Case OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew), OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.AbsentDebtorNew)
                        commit = "Вознаграждение конкурсного управляющего"
                    Case OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.DebtRestructuring),
                        OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.PropertyRealization)
                        commit = "Вознаграждение финансового управляющего"
                    Case OBVEVO.Data.DBCommon.GetGuid(ManagerProcedureType.ExternalManagementNew)
                        commit = "Вознаграждение внешнего управляющего"
                    Case Else
                        commit = "Вознаграждение конкурсного управляющего"
                End Select
                creditorClaimRow.commitment = commit
            End If

            ' Fills creditorClaim with this creditor's existing registry rows for the procedure,
            ' queue and part, so the count below decides between reuse and creation.
            CreditorRegistryBO.GetByCreditor(manproc.manproc_id, cQueue, cPart, creditorClaimRow._contact_id, creditorClaim, False, contractorTransaction)

            If creditorClaim.CreditorRegistry.Count = 0 Then
                Dim creditorRegistryRow As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(creditorClaim)
                ' The claim takes the id the new registry row already carries, before that row is
                ' added to the table.
                creditorClaimRow.registry_id = creditorRegistryRow.registry_id
                creditorRegistryRow.manproc_id = manproc.manproc_id
                creditorRegistryRow.queue = cQueue
                creditorRegistryRow.part = cPart
                creditorRegistryRow.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manproc.manproc_id, cDebtor.contact_id, contractorTransaction)
                creditorRegistryRow.number_line = CreditorRegistryBO.GetNextNumberLine(manproc.manproc_id, cQueue, cPart, Guid.Empty, contractorTransaction)
                creditorRegistryRow.contact_id = cDebtor.contact_id
                creditorRegistryRow.date_in = creditorClaimRow.claim_date
                creditorClaim.CreditorRegistry.AddCreditorRegistryRow(creditorRegistryRow)
            Else
                creditorClaimRow.registry_id = creditorClaim.CreditorRegistry(0).registry_id
            End If

            creditorClaimRow.Setclaim_ref_idNull()
            ' CreditorRegistry(0) is either the existing entry or the one just added, so the
            ' claim's queue matches its registry row in both branches.
            creditorClaimRow._queue = creditorClaim.CreditorRegistry(0).queue

            creditorClaim.CreditorClaim.AddCreditorClaimRow(creditorClaimRow)


            CreditorClaimBO.Create(creditorClaim, "", contractorTransaction)
            contractorTransaction.Commit()
            Catch
                contractorTransaction.Rollback()
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Inserts action statuses for the procedure's actions inside a transaction. After the
        ''' commit, and outside it, it links manager and debtor when g_IsProPlus is set and creates
        ''' appointments from the same action rows.
        ''' </summary>
        Private Sub UpgradeAction(TSpouseFolder As ManagerProcedureDS.ManagerProcedureRow)


            Dim transaction As IDbTransaction = Nothing
            Dim committed As Boolean = False
            Try


                transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

                Dim tActionRows As ActionDS = ActionBO.GetByProcedureId(TSpouseFolder.procedure_id, transaction)

                ActionStatusBO.InsertActionStatuses(transaction, tActionRows, TSpouseFolder.manproc_id)
                transaction.Commit()
                ' The flag keeps the handler from rolling back an already committed transaction
                ' when the later, non-transactional steps fail.
                committed = True

                If g_IsProPlus Then
                    If Not ManagerDeptorBO.IsExist(TSpouseFolder.manager_id, TSpouseFolder.deptor_id, Nothing) Then
                        ManagerDeptorBO.Create(TSpouseFolder.manager_id, TSpouseFolder.deptor_id, Nothing)
                    End If
                End If

                AppointmentBO.CreateAppointmentsByManProc(TSpouseFolder, tActionRows, WorkspaceState.CurrentUser, Nothing)

            Catch ex As Exception
                ' Exceptions end here without being rethrown or logged.
                If transaction IsNot Nothing AndAlso Not committed Then transaction.Rollback()
            End Try

        End Sub

        ''' <summary>
        ''' Makes sure the procedure folder and each fixed subfolder exist, creating only the
        ''' missing ones, then asks the file storage for the correspondence folder.
        ''' </summary>
        Private Sub CreateFolderStructure(ByVal tMenujeFolder As ManagerProcedureDS.ManagerProcedureRow)
            Dim manager_id As Guid = tMenujeFolder.manager_id
            Dim deptor_id As Guid = tMenujeFolder.deptor_id
            Dim procedure_id As Guid = tMenujeFolder.procedure_id
            Dim manproc_id As Guid = tMenujeFolder.manproc_id

            Dim procedureFolderPath As String = BO.FileStorageBO.GetProcedureFolderPath(manager_id, deptor_id, procedure_id, Nothing)
            If Not IO.Directory.Exists(procedureFolderPath) Then
                IO.Directory.CreateDirectory(procedureFolderPath)
            End If
            For Each subFolderName As String In s_SubFolders
                Dim subFolderPath As String = IO.Path.Combine(procedureFolderPath, subFolderName)
                If Not IO.Directory.Exists(subFolderPath) Then
                    IO.Directory.CreateDirectory(subFolderPath)
                End If
            Next

            BO.FileStorageBO.CreateCorespondenceFolder(manproc_id, Nothing)
        End Sub
        ''' <summary>
        ''' Subfolder names created under every procedure folder; adding a name here adds that
        ''' folder for procedures initialized afterwards.
        ''' </summary>
        Private s_SubFolders() As String = New String() {"Общие", "Корреспонденция", "Договоры", "Приказы", "Исковые заявления", "Торги", "Собрания кредиторов", "Комитет кредиторов", "Собрания работников", "Отчеты", "Инвентаризация"}

    End Class

    ''' <summary>
    ''' Codes the finish form stores in PendingAction to tell its caller which follow-up to run
    ''' after the dialog closes.
    ''' </summary>
    Public Class FinishActions
        Public Const NoAction As String = "None"
        Public Const RegisterFinish As String = "RegisterFinish"
        Public Const ShowDebtorProperty As String = "ShowDebtorProperty"
        Public Const ShowProcedureProperty As String = "ShowProcedureProperty"
        Public Const ShowPacketGenerate As String = "ShowPacketGenerate"
        Public Const PrepareFedresursMessage As String = "PrepareFedresursMessage"
    End Class
End Namespace
