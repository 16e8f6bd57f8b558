' Generates creditor claims for a procedure's team members and for the manager, and prepares the
' procedure's file-storage folders. CreateTeamClaims takes the team member's latest existing
' claim, finds or creates their contact and picks a queue. It then walks monthly or quarterly
' periods up to the end date, calling AddTeamClaimRow once per period to add claim rows to one
' shared dataset, which is saved under a single transaction and committed at the end.
' CreateContactClaim builds one manager claim on its own transaction, and PrepareProcedureFolders
' either creates the procedure folders or moves them to the new manager. All of them read form
' fields such as _manProcId, _procedureId and _managerId.
Imports System.IO
Imports System.IO.Directory
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Declension
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm


    ''' <summary>
    ''' Проверка на строку начислений. При добавлении управляющего с условием выплаты "продолжительность процедуры" в пунктах происходит добавление пунктов для уже прошедших месяцев
    ''' </summary>
    ''' <param name="managerTeam"></param>
    ''' <param name="endDate">Дата, по которую начисляются требования</param>
    ''' <param name="firstDay">Дата начала участия в процедуре</param>
    Private Sub CreateTeamClaims(ByVal managerTeam As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal endDate As Date, ByVal firstDay As Date)
        ' Collects every claim row and registry row built by AddTeamClaimRow, which receives it
        ' ByRef; it is saved once, after all periods are processed.
        Dim creditorReg As New CreditorRegistryDS

        Dim contactId As Guid = Nothing


        Dim claimDs = BO.CreditorClaimBO.GetByManProcIdAndTeamId(_manProcId, managerTeam.team_id, Nothing)
        ' Sorting by claim_date ascending puts the latest claim last; it is the starting point for
        ' new accruals, and indexing Count - 1 expects at least one existing claim.
        Dim highOrderCreditors As List(Of CreditorRegistryDS.CreditorClaimRow) = claimDs.CreditorClaim.OrderBy(Function(c) c.claim_date).ToList
        Dim findCreditor As CreditorRegistryDS.CreditorClaimRow = highOrderCreditors(highOrderCreditors.Count - 1)


        ' The name joins last, first and middle names with single spaces, skipping null parts; it
        ' is used both for the contact lookup and as each new claim's _name.
        Dim name = managerTeam.lastname
        If Not managerTeam.IsfirstnameNull Then
            name &= " " & managerTeam.firstname
        End If
        If Not managerTeam.IsmiddlenameNull Then
            name &= " " & managerTeam.middlename
        End If

        Dim inn = String.Empty
        If Not managerTeam.IsinnNull Then
            inn = managerTeam.inn
        End If

        ' The contact is matched on name plus INN, where a null INN becomes an empty string; the
        ' first match is reused, and a new contact is created from the team row only when none
        ' matches.
        Dim contCheck = BO.ContactBO.ExistsByNameINN(name, inn, Nothing)
        If contCheck.Contact.Count = 0 Then
            contactId = BO.ContactBO.CreateContactOnManagerProcedureTeam(managerTeam, Nothing)
        Else
            contactId = contCheck.Contact(0).contact_id
        End If
        Dim allTitleMonth As Date = endDate
        Dim claimLastDate As Date = findCreditor.claim_date
        ' A last claim in a later month of the same year leaves this empty branch, so nothing is
        ' generated; a last claim in a later year fails both tests and is skipped too.
        If claimLastDate.Month > allTitleMonth.Month AndAlso claimLastDate.Year = allTitleMonth.Year Then

        ElseIf claimLastDate <= allTitleMonth Then
            ' Keeps the untouched last claim date so the quarterly loop can skip quarters that are
            ' already covered.
            Dim claimDateOnFilling As Date = findCreditor.claim_date
            ' The latest claim is raised to the current amount if it is lower, and never lowered;
            ' the update also receives the earliest claim and its own newly begun transaction.
            If findCreditor.claim_sum < managerTeam.amount Then
                findCreditor.claim_sum = managerTeam.amount

                BO.CreditorClaimBO.Update(findCreditor, highOrderCreditors(0), False, claimDs, DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted), True)
            End If
            ' Part 0 is used for the registry lookup and new registry rows.
            Dim part As Byte = 0
            ' Queue defaults to 11. Queue 1 gives 14 for a procedure for a physical person and 13
            ' otherwise; queue 2 gives 14 only when the procedure is not for a physical person;
            ' every other combination stays 11.
            Dim queue As Integer = 11

            If managerTeam.queue = 1 AndAlso DBCommon.ProcedureForPhysical(_procedureId) Then
                queue = 14
            End If
            If managerTeam.queue = 1 AndAlso Not DBCommon.ProcedureForPhysical(_procedureId) Then
                queue = 13
            End If
            If managerTeam.queue = 2 AndAlso Not DBCommon.ProcedureForPhysical(_procedureId) Then
                queue = 14
            End If
            Try
                ' Number lookups and the final Create share this transaction, and only Commit
                ' makes the rows persistent; an exception jumps to the Catch before Commit.
                Using doc = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)



                ' Regularity 2 accrues by quarters; any other value accrues month by month.
                If managerTeam.regularity = 2 Then
                    ' The first period starts on day 1 of the month that GetMonthPeriodStart
                    ' returns for the last claim's date, in that claim's year.
                    Dim startQuaterPeriodDate = New Date(claimLastDate.Year, DBCommon.GetMonthPeriodStart(claimLastDate), 1)

                    While startQuaterPeriodDate.CompareTo(allTitleMonth) <= 0
                        Dim startQuarter As Date = startQuaterPeriodDate
                        ' A period spans three months minus a day, so a start of April 1 gives an
                        ' end of June 30.
                        Dim endQuarter As Date = startQuaterPeriodDate.AddMonths(3).AddDays(-1)
                        Dim quaterSum As Double = managerTeam.amount
                        Dim fullPeriod = True

                        ' qDays counts both ends, so April 1 to June 30 gives 91 days; it is taken
                        ' before clipping so that proration uses the full period length.
                        Dim qDays As Long = DateDiff(DateInterval.Day, startQuarter, endQuarter) + 1
                        ' Periods that start on or before the last claim's date are treated as
                        ' already claimed and are skipped without a row.
                        If startQuarter <= claimDateOnFilling Then
                            startQuaterPeriodDate = startQuaterPeriodDate.AddMonths(3)
                            Continue While
                        End If
                        If startQuarter < claimLastDate Then
                            startQuarter = claimLastDate
                            fullPeriod = False
                        End If

                        ' The last period is cut at the end date and marked partial.
                        If endQuarter > allTitleMonth Then
                            endQuarter = allTitleMonth
                            fullPeriod = False
                        End If

                        If Not fullPeriod Then
                            ' Partial periods are prorated by day. For example, an amount of 91000
                            ' over April 1–June 30 clipped at May 15 covers 45 of 91 days and
                            ' gives 45000.
                            quaterSum = quaterSum / qDays * (DateDiff(DateInterval.Day, startQuarter, endQuarter) + 1)
                        End If
                        ' The (possibly clipped) period end is passed as the date; AddTeamClaimRow
                        ' uses only its year and month to place the payment day.
                        Me.AddTeamClaimRow(contactId, name, managerTeam, part, queue, endQuarter, allTitleMonth, doc, managerTeam.team_id, quaterSum, creditorReg)
                        startQuaterPeriodDate = startQuaterPeriodDate.AddMonths(3)
                    End While
                Else
                    ' startCountDay is the number of days charged in the last claim's month, and
                    ' endCountDay is the number charged in the end month.
                    Dim startCountDay = 0
                    Dim endCountDay = 0
                    If claimLastDate.Month = allTitleMonth.Month AndAlso claimLastDate.Year = allTitleMonth.Year Then
                        ' When both dates fall in one month, the days run from firstDay to the end
                        ' date inclusive. For example, firstDay on the 5th and an end date on the
                        ' 20th give 16; if firstDay is not earlier, the end date's day number is
                        ' used.
                        If firstDay.Day < allTitleMonth.Day Then
                            startCountDay = allTitleMonth.Day - firstDay.Day + 1
                        Else
                            startCountDay = allTitleMonth.Day
                        End If

                        endCountDay = allTitleMonth.Day
                    Else
                        ' Across months, the last claim's month is charged in full, since
                        ' startCountDay equals its length, and the end month up to the end date's
                        ' day.
                        startCountDay = Date.DaysInMonth(claimLastDate.Year, claimLastDate.Month)
                        endCountDay = allTitleMonth.Day


                    End If
                    ' payment_info 0 shifts both bounds one month forward, so each month's accrual
                    ' is dated in the following month.
                    If managerTeam.payment_info = 0 Then
                        claimLastDate = claimLastDate.AddMonths(1)
                        allTitleMonth = allTitleMonth.AddMonths(1)
                    End If


                    For Each monthBetweenTwoDate In Util.GetMonthsBetweenTwoDate(claimLastDate, allTitleMonth)

                        Dim monthSum As Double = managerTeam.amount
                        ' The last claim's month is prorated against the length of the original
                        ' claim's month. For example, a last claim in March, with an end date of
                        ' June 20 and an amount of 30000, gives 30000 for March, full amounts for
                        ' April and May, and 30000 / 30 * 20 = 20000 for June.
                        If monthBetweenTwoDate.Year = claimLastDate.Year AndAlso monthBetweenTwoDate.Month = claimLastDate.Month Then
                            Dim lastDay = Date.DaysInMonth(findCreditor.claim_date.Year, findCreditor.claim_date.Month)
                            monthSum = managerTeam.amount / lastDay * startCountDay
                        ElseIf monthBetweenTwoDate.Year = allTitleMonth.Year AndAlso monthBetweenTwoDate.Month = allTitleMonth.Month Then
                            Dim daysInMonth As Integer = 0

                            ' The divisor is the length of endDate's own month, even when
                            ' payment_info 0 has shifted allTitleMonth forward.
                            daysInMonth = Date.DaysInMonth(endDate.Year, endDate.Month)

                            monthSum = managerTeam.amount / daysInMonth * endCountDay
                        End If
                        AddTeamClaimRow(contactId, name, managerTeam, part, queue, monthBetweenTwoDate, allTitleMonth, doc,
                                         managerTeam.team_id, monthSum, creditorReg)
                    Next
                End If



                ' Create is called only when at least one claim row and one registry row were
                ' collected.
                If creditorReg.CreditorClaim.Count > 0 AndAlso creditorReg.CreditorRegistry.Count > 0 Then

                    BO.CreditorClaimBO.Create(creditorReg, String.Empty, doc)

                End If
                doc.Commit()
                End Using

            Catch ex As Exception
                ' Any failure while building or saving the rows is shown to the user and not
                ' rethrown.
                Alert.Error("Ошибка при создании текущих требований для привлеченного специалиста после продления процедуры", ex)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Создание требования по вознаграждению и расходам управляющего
    ''' </summary>
    ''' <param name="group_name">Наименование</param>
    ''' <param name="manager_team">Строка таблицы с данными о управляющем</param>
    ''' <param name="part">Часть очереди</param>
    ''' <param name="bits">Очередь</param>
    ''' <param name="claimDate">Дата, по которую начисляются требования</param>
    ''' <param name="firstDayManagerInProcedure">Дата периода начисления</param>
    ''' <param name="claimSum">Общаяя сумма требования по управляющему в текущий месяц</param>
    ''' <param name="creditorReg">Датасет с данными по реестру</param>
    Private Sub AddTeamClaimRow(ByVal managerContactId As Guid, ByVal group_name As String,
                                 ByVal manager_team As ManagerProcedureTeamDS.ManagerProcedureTeamRow,
                                   ByVal part As Byte, ByVal bits As Integer,
                                   ByVal firstDayManagerInProcedure As Date,
                                   ByVal claimDate As Date, ByVal trans As System.Data.IDbTransaction, ByVal team_id As Guid, ByVal claimSum As Double, ByRef creditorReg As CreditorRegistryDS)

        ' The row is created from the caller's dataset, filled in below, and only appended to the
        ' dataset at the end of the method.
        Dim cr_row As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditorReg)
        Dim _wc As New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
        ' A calendar index of -1 means no work calendar exists for that year, so holidays cannot
        ' be checked.
        Dim _cal As Integer = _wc.GetCalendarIndexByYear(firstDayManagerInProcedure.Year)
        Dim defaultDay As Integer = 0
        ' payment_day 31 means the last day of the month; any other value pays on payment_day + 1,
        ' so 14 gives the 15th. A month shorter than payment_day + 1 uses its last day.
        If manager_team.payment_day = 31 Then
            defaultDay = Date.DaysInMonth(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month)
        Else
            defaultDay = Math.Min(CInt(manager_team.payment_day + 1), Date.DaysInMonth(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month))
        End If

        ' Without a calendar, the claim is simply dated on defaultDay of the given month.
        If (_cal = -1) Then
            cr_row.claim_date = New Date(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month, defaultDay)
        Else
            ' The holidays come back as day numbers of the month, which are compared against
            ' curDay.
            Dim _holidays As Integer() = _wc.Years(_cal).GetHolidaysInMonth(firstDayManagerInProcedure.Month)
            Dim curDay = 0

            ' Both branches below end up at defaultDay, because for payment_day 31 defaultDay is
            ' already the month's last day.
            Dim datePayment = firstDayManagerInProcedure
            If manager_team.payment_day = 31 Then
                curDay = Date.DaysInMonth(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month)
                datePayment = New Date(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month, curDay)
            Else
                curDay = defaultDay
                datePayment = New Date(firstDayManagerInProcedure.Year, firstDayManagerInProcedure.Month, curDay)
            End If
            ' payment_on_day_off 1 moves the payment back and 2 moves it forward, day by day,
            ' until the day is not a holiday; any other value keeps the date even if it is a
            ' holiday.
            If manager_team.payment_on_day_off = 1 OrElse manager_team.payment_on_day_off = 2 Then
                While _holidays.Contains(curDay)
                    If manager_team.payment_on_day_off = 1 Then
                        datePayment = datePayment.AddDays(-1)
                        curDay = datePayment.Day
                    ElseIf manager_team.payment_on_day_off = 2 Then
                        datePayment = datePayment.AddDays(1)
                        curDay = datePayment.Day
                    End If
                    ' The calendar is looked up again because stepping can cross into another
                    ' year. If that year has no calendar, the shifted year and month are kept, but
                    ' the day falls back to defaultDay.
                    _cal = _wc.GetCalendarIndexByYear(datePayment.Year)
                    If _cal = -1 Then
                        curDay = defaultDay
                        Exit While
                    End If
                    ' The holidays are reloaded for the month of the shifted date, since stepping
                    ' can also cross a month boundary.
                    _holidays = _wc.Years(_cal).GetHolidaysInMonth(datePayment.Month)
                End While
            End If

            cr_row.claim_date = New Date(datePayment.Year, datePayment.Month, curDay)
        End If
        ' The sum is converted without rounding, unlike CreateContactClaim, which rounds to two
        ' decimals.
        cr_row.claim_sum = New Decimal(claimSum)

        cr_row.include = True
        cr_row.manproc_id = _manProcId
        cr_row._part = 1
        cr_row._name = group_name
        ' Line and claim numbers are read inside the caller's transaction for queue bits, with
        ' part 0 for the line number, while the claim's own _part is set to 1.
        cr_row.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, bits, CByte(0), Nothing, trans)
        cr_row.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Nothing, bits, trans)
        If Not manager_team.Iscategory_idNull Then
            cr_row.commitment = AccountCategoryBO.GetNameById(manager_team.category_id, trans)
        End If

        cr_row.man_proc_team_id = team_id
        ' The document text is assembled only from non-null parts, giving for example "kind №
        ' number от date г." or just "№ number" when the kind is null.
        Dim claim_doc As String = String.Empty
        If Not manager_team.Isdoc_kindNull Then
            claim_doc = manager_team.doc_kind
        End If
        If Not manager_team.Isdoc_numberNull Then
            claim_doc = claim_doc & " № " & manager_team.doc_number
        End If
        If Not manager_team.Isdoc_dateNull Then
            claim_doc = claim_doc & " от " & CStr(manager_team.doc_date) & " г."
        End If
        cr_row.claim = claim_doc
        cr_row._contact_id = managerContactId
        ' Loads the creditor's registry entries for this queue, part and contact into the shared
        ' dataset; the count checked next reflects that dataset.
        CreditorRegistryBO.GetByCreditor(_manProcId, bits, part, cr_row._contact_id, creditorReg, False, trans)

        ' With no registry entry, a new one is created, and the claim's registration date and
        ' registry link come from this claim.
        If creditorReg.CreditorRegistry.Count = 0 Then
            Dim reg_row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(creditorReg)
            cr_row.registry_id = reg_row.registry_id
            reg_row.manproc_id = _manProcId
            reg_row.queue = bits
            reg_row.part = part
            reg_row.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, managerContactId, trans)
            reg_row.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, bits, part, Nothing, trans)
            reg_row.contact_id = managerContactId
            reg_row.date_in = cr_row.claim_date
            creditorReg.CreditorRegistry.AddCreditorRegistryRow(reg_row)
        Else
            cr_row.registry_id = creditorReg.CreditorRegistry(0).registry_id
        End If

        cr_row.Setclaim_ref_idNull()
        ' The claim takes its queue from the first registry row in the dataset.
        cr_row._queue = creditorReg.CreditorRegistry(0).queue
        creditorReg.CreditorClaim.AddCreditorClaimRow(cr_row)

    End Sub

    ''' <summary>
    ''' Builds and saves one manager claim, with its registry entry when needed, on a transaction
    ''' begun here, and uses the queue and part passed in.
    ''' </summary>
    Private Sub CreateContactClaim(ByVal managerContact As ContactDS.ContactRow, ByVal part As Byte, ByVal queue As Byte, ByVal manager_team As ManagerProcedureDS.ManagerProcedureRow, ByVal termDate As Date, ByVal defaultSum As Double, ByVal claimDate As Date)
        Dim dbTrans = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

        Dim creditorReg As New CreditorRegistryDS()
        Dim cr_row As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(creditorReg)
        cr_row._contact_id = managerContact.contact_id

        ' A claim date inside termDate's month is kept; otherwise the last day of termDate's month
        ' is used, so a claim date from an earlier month moves to that month's end.
        If claimDate.Year = termDate.Year AndAlso claimDate.Month = termDate.Month Then
            cr_row.claim_date = claimDate
        Else
            cr_row.claim_date = New Date(termDate.Year, termDate.Month, Date.DaysInMonth(termDate.Year, termDate.Month))
        End If
        cr_row.include = True
        cr_row.manproc_id = _manProcId
        ' Rounds the sum to two decimals before storing it as Decimal.
        cr_row.claim_sum = New Decimal(Math.Round(defaultSum, 2))
        cr_row._part = part
        cr_row._name = managerContact.ContactFullName
        cr_row.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, part, Nothing, dbTrans)
        cr_row.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Nothing, queue, dbTrans)
        ' The commitment text depends on the procedure's parent type: competitive or absent
        ' debtor, observation, restructuring or property realization, or external management; any
        ' other parent type, or a null parent, leaves it unset.
        Dim managerProc = BO.ProcedureBO.GetById(_procedureId, dbTrans).Procedure(0)
        If Not managerProc.Isparent_idNull Then
            If (managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
                cr_row.commitment = "Вознаграждение конкурсного управляющего"
            ElseIf (managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) Then
                cr_row.commitment = "Вознаграждение временного управляющего"
            ElseIf (managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                        managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
                cr_row.commitment = "Вознаграждение финансового управляющего"
            ElseIf (managerProc.parent_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
                cr_row.commitment = "Вознаграждение внешнего управляющего"
            End If
        End If
        Dim contactTitle As ContactDS = BO.ContactBO.GetById(manager_team.contact_id, dbTrans)
        Dim nameManager As String = String.Empty
        ' Declines the manager contact's last name into the genitive case, falling back to the
        ' full contact name when the result is empty.
        nameManager = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactTitle.Contact(0).lastname, Padezh.Genitive)
        If nameManager = String.Empty Then
            nameManager = contactTitle.Contact(0).ContactFullName
        End If
        ' The reason is prefixed with "Определение" if either foundation is a Definition, or with
        ' "Решение" only if the assignment foundation is a Solution; otherwise no reason is set.
        If _generalTab.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition OrElse _generalTab.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition Then
            cr_row.reason = "Определение " & nameManager & " по делу № " & CStr(manager_team.verdict_id) & " от " & cr_row.claim_date
        ElseIf _generalTab.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution Then
            cr_row.reason = "Решение " & nameManager & " по делу № " & CStr(manager_team.verdict_id) & " от " & cr_row.claim_date
        End If

        ' Looks up the registry with the same steps as AddTeamClaimRow, but using the given part
        ' and queue.
        BO.CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, cr_row._contact_id, creditorReg, False, dbTrans)

        If creditorReg.CreditorRegistry.Count = 0 Then
            Dim reg_row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(creditorReg)
            cr_row.registry_id = reg_row.registry_id
            reg_row.manproc_id = _manProcId
            reg_row.queue = queue
            reg_row.part = part
            reg_row.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, managerContact.contact_id, dbTrans)
            reg_row.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, Nothing, dbTrans)
            reg_row.contact_id = managerContact.contact_id
            reg_row.date_in = cr_row.claim_date
            creditorReg.CreditorRegistry.AddCreditorRegistryRow(reg_row)
        Else
            cr_row.registry_id = creditorReg.CreditorRegistry(0).registry_id
        End If

        cr_row.Setclaim_ref_idNull()
        cr_row._queue = creditorReg.CreditorRegistry(0).queue
        creditorReg.CreditorClaim.AddCreditorClaimRow(cr_row)

        ' Saves the claim and any new registry row on dbTrans.
        BO.CreditorClaimBO.Create(creditorReg, String.Empty, dbTrans)
    End Sub

    ''' <summary>
    ''' Создание папок процедуры в файловом хранилище либо перенос папки процедуры в папку нового управляющего
    ''' </summary>
    ''' <param name="managerTeam">Процедура</param>
    ''' <param name="changeOnManager">Признак смены управляющего</param>
    ''' <param name="oldManagerId">Прежний управляющий</param>
    Private Sub PrepareProcedureFolders(ByVal managerTeam As ManagerProcedureDS.ManagerProcedureRow, ByVal changeOnManager As Boolean, ByVal oldManagerId As Guid)
        ' Procedure states 1 and 3 create the folder tree; the move branch runs only for other
        ' states, and only when the manager has changed.
        If _procedureState = 1 OrElse _procedureState = 3 Then
            Dim _generalManProc As New ManProcGeneralTab
            Dim manProcTypeId As Guid
            Try
                ' Reads the "general information" tab as JSON from the embedded browser. A failure
                ' is only logged, leaving the default-constructed tab object in place.
                Dim jsonStringManProcGeneralInfo = CStr(BrowserExtension.InvokeScript(wbMainInfo, "return window.getContentFromTab();"))
                _generalManProc = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(jsonStringManProcGeneralInfo)
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")

            End Try
            manProcTypeId = _generalManProc.ProcedureType.TypeId

            ' The root folder is keyed by the form's manager, debtor and the procedure type from
            ' the tab.
            Dim mainProcFolderPath = FileStorageBO.GetProcedureFolderPath(_managerId, _deptorId, manProcTypeId, Nothing)
            If Not Exists(mainProcFolderPath) Then
                CreateDirectory(mainProcFolderPath)
            End If

            ' Creates one subfolder for each entry in _attachmentPaths under the procedure folder,
            ' skipping any that already exist.
            For Each folder In _attachmentPaths
                Dim mainProcPaath = IO.Path.Combine(mainProcFolderPath, folder)
                If Not Exists(mainProcPaath) Then
                    CreateDirectory(mainProcPaath)
                End If
            Next

            FileStorageBO.CreateCorespondenceFolder(managerTeam.manproc_id, Nothing)
        ElseIf changeOnManager Then
            ' Both paths use the procedure_id from the row, differing only in the manager id.
            Dim oldManagerFolderPath = FileStorageBO.GetProcedureFolderPath(oldManagerId, managerTeam.deptor_id, managerTeam.procedure_id, Nothing)
            Dim mainManagerFolderPath = FileStorageBO.GetProcedureFolderPath(_managerId, managerTeam.deptor_id, managerTeam.procedure_id, Nothing)

            ' Ensures the new manager's parent folder exists before the move into it.
            Dim newDeptorFolderPath = FileStorageBO.GetManagerFolderPath(_managerId, Nothing)
            Try
                If Not Exists(newDeptorFolderPath) Then
                    CreateDirectory(newDeptorFolderPath)
                End If
                ' The move runs only when the old folder exists; Directory.Move also fails if the
                ' destination already exists, and that failure lands in the Catch below.
                If Exists(oldManagerFolderPath) Then

                    Directory.Move(oldManagerFolderPath, mainManagerFolderPath)
                End If

            Catch ex As Exception
                _log.Error("Ошибка при переносе папки процедуры в папку нового управляющего", ex)
                ' The warning names both directories so that the user can copy the folder by hand
                ' after a failed move.
                OBVEVO.Common.Alert.Warning(Me, "При переносе директории процедуры в папку нового управляющего произошла ошибка." & _
                Environment.NewLine & "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & _
                 Environment.NewLine & """" & oldManagerFolderPath & """" & _
                 Environment.NewLine & "в директорию " & _
                 Environment.NewLine & """" & mainManagerFolderPath & """" & _
                 Environment.NewLine & "с помощью средств операционной системы вашего компьютера.")
            End Try

        End If

    End Sub


End Class
End Namespace
