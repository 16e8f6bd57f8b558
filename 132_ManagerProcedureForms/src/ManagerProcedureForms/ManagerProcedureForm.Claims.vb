' Creates creditor claim rows for a manager procedure and prepares or relocates the procedure's
' file-storage folders. CreateSpecialistClaims takes a team member row, finds or creates the
' matching contact and, when the prolongation end is not before the latest claim, generates
' quarterly or monthly claims up to that end. AddClaimRow builds each of these rows, moves its
' payment date off calendar holidays, and links it to an existing or new registry row in the
' dataset passed in. CreateCreditorClaim builds and saves a single remuneration claim under its
' own transaction. MoveProcedureFolders creates the folder tree in form modes 1 and 3, or
' otherwise moves the procedure folder to the current manager when a claim flag is set.
Imports log4net
Imports OBVEVO
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm

#Region "Declarations"
#Region "Variables"

#End Region

#End Region

#Region "Methods"
#Region "Private Methods"
    ''' <summary>
    ''' Окончание процедуры продления для привлеченного специалиста
    ''' </summary>
    ''' <param name="person">Данные привлеченного специалиста</param>
    ''' <param name="prolongationDate">Дата окончания продления</param>
    Private Sub CreateSpecialistClaims(ByVal person As Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow, _
                                  ByVal prolongationDate As Date, ByVal changeDate As Date)
        ' Collects every generated claim and registry row so that they can be saved in one Create
        ' call at the end.
        Dim CreditorRegistryDS As New Data.CreditorRegistryDS
        Dim contactID As Guid = Guid.Empty

        ' The claims already stored for this team member in this procedure; the newest of them is
        ' the starting point for the new claims.
        Dim creditorClaimDs As Data.CreditorRegistryDS = Data.BO.CreditorClaimBO.GetByManProcIdAndTeamId(_manProcId, person.team_id, Nothing)
        'Последнее текущее требование
        Dim claimList As List(Of Data.CreditorRegistryDS.CreditorClaimRow) = creditorClaimDs.CreditorClaim.OrderBy(Function(cc) cc.claim_date).ToList
        ' Claims are sorted by date ascending, so the last item is the latest claim; at least one
        ' claim must exist, or Item(-1) throws.
        Dim creditorClaimRow As Data.CreditorRegistryDS.CreditorClaimRow = claimList.Item(claimList.Count - 1)

        'проверяем, существует ли такой контакт для привлеченного специалиста
        '---------------------------------------------------------------
        Dim personName As String = person.lastname
        ' The contact is matched by the full name (last, first, middle, with null parts skipped)
        ' together with the INN, which is empty when not set.
        If Not (person.IsfirstnameNull) Then
            personName &= " " & person.firstname
        End If
        If Not (person.IsmiddlenameNull) Then
            personName &= " " & person.middlename
        End If
        Dim inn = String.Empty
        If Not person.IsinnNull Then
            inn = person.inn
        End If
        Dim dsContact As Data.ContactDS = Data.BO.ContactBO.ExistsByNameINN(personName, inn, Nothing)

        ' With no match, a contact is created from the team row; with several matches, the first
        ' one is used.
        If (dsContact.Contact.Count = 0) Then
            'создаем нового контакта в базе на основании выбранного физ.лица
            '------------------------------------------
            contactID = Data.BO.ContactBO.CreateContactOnManagerProcedureTeam(person, Nothing)
        Else
            contactID = dsContact.Contact(0).contact_id
        End If

        ' Надо создать новое КТ, если достигнут конец процедуры
        '---------------------------------------------------------------
        'Дата окончания процедуры продления
        Dim claimDate As Date = prolongationDate
        'дата последнего текущего требования
        Dim dateTR As Date = creditorClaimRow.claim_date
        ' Claims are generated only when the latest claim is not after the prolongation end; the
        ' month test lets a later month of an earlier year through to the full date comparison on
        ' the next line.
        If (dateTR.Month <= claimDate.Month OrElse dateTR.Year <> claimDate.Year) Then
            If dateTR <= claimDate Then

                'Проверяем сумму
                Dim sum As Decimal = creditorClaimRow.claim_sum
                Dim pSum As Decimal = person.amount
                ' The latest claim's sum is only ever raised to the person's current amount, never
                ' lowered; claimList(0), the earliest claim, is passed along with it.
                If sum < pSum Then
                    creditorClaimRow.claim_sum = pSum
                    Data.BO.CreditorClaimBO.Update(creditorClaimRow, claimList(0), False, creditorClaimDs, Data.DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted), True)
                End If

                'Определение очереди для привлеченного специалиста в процедуре
                Dim part As Byte = 0
                ' Queue mapping: person queue 1 gives 14 for procedures on physical persons and 13
                ' otherwise; queue 2 gives 14 only for non-physical procedures; every other case
                ' keeps 11.
                Dim queue As Integer = 11
                If person.queue = 1 Then
                    If (Data.DBCommon.ProcedureForPhysical(_procedureTypeId)) Then
                        queue = 14
                    End If
                End If
                If person.queue = 1 Then
                    If Not Data.DBCommon.ProcedureForPhysical(_procedureTypeId) Then
                        queue = 13
                    End If
                End If
                If person.queue = 2 Then
                    If Not Data.DBCommon.ProcedureForPhysical(_procedureTypeId) Then
                        queue = 14
                    End If

                End If
                Dim _transaction1 As IDbTransaction = Nothing
                Try
                    ' Every row number and registry lookup inside AddClaimRow runs on this
                    ' transaction, and the final Create uses it as well.
                    _transaction1 = Data.DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

                    ' Regularity 2 is the quarterly mode; any other value takes the monthly branch
                    ' below.
                    If person.regularity = 2 Then
                        'Ежеквартально
                        Dim cpDate As New Date(dateTR.Year, _
                                             Data.DBCommon.GetMonthPeriodStart(dateTR), 1)

                        ' The walk starts at the first day of the month returned by
                        ' GetMonthPeriodStart for the latest claim's date and advances three
                        ' months per step until it passes the prolongation end.
                        While cpDate.CompareTo(prolongationDate) <= 0

                            Dim oldDate = cpDate
                            Dim newDate = cpDate.AddMonths(3).AddDays(-1)

                            Dim addSum As Double = Convert.ToDouble(person.amount)

                            Dim isFull = True
                            'Количество дней в периоде
                            Dim _periodCount = DateDiff(DateInterval.Day, oldDate, newDate) + 1
                            ' Quarters that begin on or before the latest claim's date are treated
                            ' as already claimed and skipped.
                            If (oldDate <= dateTR) Then
                                cpDate = cpDate.AddMonths(3)
                                Continue While

                            End If
                            If (oldDate < dateTR) Then
                                oldDate = dateTR
                                isFull = False

                            End If

                            ' A quarter running past the end date is cut at that date and marked
                            ' partial.
                            If (newDate > claimDate) Then

                                newDate = claimDate
                                isFull = False
                            End If
                            If Not isFull Then
                                'корректируем сумму обязательства относительно реального кол-ва дней
                                addSum = addSum / _periodCount * (DateDiff(DateInterval.Day, oldDate, newDate) + 1)
                            End If
                            ' The claim is dated by the quarter's last day, which AddClaimRow then
                            ' shifts to the payment day.
                            AddClaimRow(contactID, personName, person, part, queue, newDate, claimDate, _transaction1, _
                    person.team_id, addSum, CreditorRegistryDS)

                            cpDate = cpDate.AddMonths(3)

                        End While
                    Else
                        ' Days to pay in the first month and in the last month of the range.
                        Dim earlierEndDay As Integer = 0
                        Dim onEndDay As Integer = 0
                        ' When the latest claim and the end fall in the same month, the first
                        ' month covers change day to end day inclusive (change on 10, end on 20
                        ' gives 11 days); if the change day is not earlier, the whole span up to
                        ' the end day counts.
                        If dateTR.Month = claimDate.Month AndAlso dateTR.Year = claimDate.Year Then
                            If (changeDate.Day < claimDate.Day) Then
                                earlierEndDay = (claimDate.Day - changeDate.Day) + 1 ' увеличиваем на 1, потомучто например с 20го по 20е будет не 20 суток, а 21.
                            Else
                                earlierEndDay = claimDate.Day
                            End If

                            onEndDay = claimDate.Day

                        Else 'нужно добавить требование за пропущенный период
                            ' Otherwise the month of the latest claim is paid in full, and the end
                            ' month up to its end day.
                            earlierEndDay = DateTime.DaysInMonth(dateTR.Year, dateTR.Month)
                            onEndDay = claimDate.Day
                        End If

                        ' A payment_info of 0 shifts both bounds one month forward, so each
                        ' month's claim falls in the following month.
                        If (person.payment_info = 0) Then
                            'Сдвигаем даты на 1 месяц вперед
                            dateTR = dateTR.AddMonths(1)
                            claimDate = claimDate.AddMonths(1)
                        End If


                        ' Each month that GetMonthsBetweenTwoDate yields gets one claim; months
                        ' strictly between the first and last keep the full amount.
                        For Each months As Date In Common.Util.GetMonthsBetweenTwoDate(dateTR, claimDate)
                            Dim addSummaEachMounth = Convert.ToDouble(person.amount)
                            '
                            '   Перерасчет суммы новых требований
                            If months.Year = dateTR.Year AndAlso months.Month = dateTR.Month Then
                                Dim sumOmChagesDay As Integer = DateTime.DaysInMonth(creditorClaimRow.claim_date.Year, creditorClaimRow.claim_date.Month)
                                ' First month is pro-rated by the latest claim's month length: an
                                ' amount of 30000 in a 30-day month with 11 days gives 11000; when
                                ' the first and last months coincide, only this branch applies.
                                addSummaEachMounth = (person.amount / sumOmChagesDay) * earlierEndDay
                            ElseIf months.Year = claimDate.Year AndAlso months.Month = claimDate.Month Then

                                Dim cnt As Integer = 0
                                cnt = DateTime.DaysInMonth(prolongationDate.Year, prolongationDate.Month)
                                ' Last month is pro-rated by the length of the prolongation end's
                                ' month times the end day.
                                addSummaEachMounth = person.amount / cnt * onEndDay

                            End If

                            AddClaimRow(contactID, personName, person, part, queue, months, claimDate, _transaction1, _
                    person.team_id, addSummaEachMounth, CreditorRegistryDS)
                        Next

                    End If

                    ' Nothing is written unless at least one claim and a registry row were
                    ' produced.
                    If CreditorRegistryDS.CreditorClaim.Count > 0 AndAlso CreditorRegistryDS.CreditorRegistry.Count > 0 Then
                        Data.BO.CreditorClaimBO.Create(CreditorRegistryDS, String.Empty, _transaction1)
                    End If
                Catch ex As Exception
                    ' On any failure the user is alerted and the transaction is rolled back and
                    ' disposed, so none of the generated rows are saved.
                    Common.Alert.Error("Ошибка при создании текущих требований для привлеченного специалиста после продления процедуры", ex, Nothing)
                    If _transaction1 IsNot Nothing Then
                        Try
                            _transaction1.Rollback()
                        Finally
                            _transaction1.Dispose()
                        End Try
                    End If
                End Try


            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one claim row for the given month and adds it to ccDs, also adding a registry row to
    ''' ccDs when none is found for the contact, queue and part.
    ''' </summary>
    Private Sub AddClaimRow(contactID As Guid, claimName As String,
                               person As Data.ManagerProcedureTeamDS.ManagerProcedureTeamRow,
                               ByVal part As Byte, queue As Integer, _
                            ByVal needDate As Date, ByVal dateClaim As Date, ByVal transaction As IDbTransaction, teamId As Guid, addsum As Double, ByRef ccDs As Data.CreditorRegistryDS)
        Dim ccRow As Data.CreditorRegistryDS.CreditorClaimRow = Data.BO.CreditorClaimBO.NewCreditorClaimRow(ccDs)

        ' The work calendar supplies the holidays for each year; GetCalendarIndexByYear returns -1
        ' when a year has no calendar.
        Dim WorkCalendarManager As New OBVEVO.SharpUtils.Actions.WorkCalendarManager(Common.Settings.Instance.AConnectedFMRoot)
        Dim indYear As Integer = WorkCalendarManager.GetCalendarIndexByYear(needDate.Year)
        Dim day As Integer = 0


        ' A payment_day of 31 means the month's last day; any other value gives payment_day + 1,
        ' clamped to the month's length, so 30 in a 28-day month gives 28.
        If person.payment_day = 31 Then
            ' Последний день месяца
            day = Date.DaysInMonth(needDate.Year, needDate.Month)
        Else
            day = Math.Min(person.payment_day + 1, Date.DaysInMonth(needDate.Year, needDate.Month))
        End If
        ' Without a calendar for the year the computed day is used as is.
        If indYear = -1 Then
            ccRow.claim_date = New Date(needDate.Year, needDate.Month, day)
        Else

            Dim hid As Integer() = WorkCalendarManager.Years(indYear).GetHolidaysInMonth(needDate.Month)
            Dim dd As Integer = 0
            Dim tdate As Date = needDate
            If person.payment_day = 31 Then
                dd = Date.DaysInMonth(needDate.Year, needDate.Month)
                tdate = New Date(needDate.Year, needDate.Month, dd)
            Else
                dd = Math.Min(person.payment_day + 1, Date.DaysInMonth(needDate.Year, needDate.Month))
                tdate = New Date(needDate.Year, needDate.Month, dd)
            End If
            ' Mode 1 moves the date back and mode 2 moves it forward one day at a time while it
            ' falls on a holiday; other modes keep the payment day even on a holiday.
            If person.payment_on_day_off = 1 OrElse person.payment_on_day_off = 2 Then
                'if weekend
                While hid.Contains(dd)
                    If person.payment_on_day_off = 1 Then
                        tdate = tdate.AddDays(-1)
                        dd = tdate.Day
                    ElseIf person.payment_on_day_off = 2 Then
                        tdate = tdate.AddDays(1)
                        dd = tdate.Day
                    End If
                    ' Each step re-reads the holidays for the new date's month, so a shift across
                    ' a month or year boundary is checked against the right calendar, and the loop
                    ' stops when the new year has no calendar.
                    indYear = WorkCalendarManager.GetCalendarIndexByYear(tdate.Year)
                    If indYear = -1 Then
                        ccRow.claim_date = New Date(tdate.Year, tdate.Month, day)
                        Exit While
                    Else
                        hid = WorkCalendarManager.Years(indYear).GetHolidaysInMonth(tdate.Month)
                    End If
                End While
            End If
            ' The final claim date is the payment day after any holiday shifts.
            ccRow.claim_date = New Date(tdate.Year, tdate.Month, dd)
        End If



        'вводим сумму обязательства
        '---------------------------------------------------------------
        ccRow.claim_sum = addsum

        ccRow.include = True
        ccRow.manproc_id = _manProcId
        ccRow._part = 1 ' first part
        ccRow._name = claimName
        ' Line and claim numbers are read per queue inside the transaction, so they follow the
        ' rows already written under it.
        ccRow.number_line = Data.BO.CreditorClaimBO.GetNextNumberLine(_manProcId, _
                                                            queue, 0, Guid.Empty, transaction)
        ccRow.claim_no = Data.BO.CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, queue, transaction)
        If (Not person.Iscategory_idNull) Then
            ccRow.commitment = Data.BO.AccountCategoryBO.GetNameById(person.category_id, transaction)
        End If
        ccRow.man_proc_team_id = teamId
        Dim reason As String = String.Empty

        ' The basis text is assembled from document kind, number and date, each part skipped when
        ' null, in the form "kind № number от date г.".
        If Not person.Isdoc_kindNull Then
            reason = person.doc_kind
        End If

        If Not person.Isdoc_numberNull Then
            reason = reason & " № " & person.doc_number
        End If
        If Not person.Isdoc_dateNull Then
            reason = reason & " от " & person.doc_date & " г."
        End If
        ccRow.claim = reason
        ccRow._contact_id = contactID


        '   Проверка на наличие требований
        '----------------------------------
        Data.BO.CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, ccRow._contact_id, ccDs, False, transaction)

        ' With no registry row, one is created with the next creditor number and line number, and
        ' its entry date is this claim's date.
        If ccDs.CreditorRegistry.Count = 0 Then
            'регистр в процедуре отстутствует
            '----------------------------------------------------------
            Dim rrRow As Data.CreditorRegistryDS.CreditorRegistryRow = _
                 Data.BO.CreditorRegistryBO.NewCreditorRegistryRow(ccDs)
            ccRow.registry_id = rrRow.registry_id
            rrRow.manproc_id = _manProcId
            rrRow.queue = queue
            rrRow.part = part
            rrRow.creditor_no = Data.BO.CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactID, transaction)
            rrRow.number_line = Data.BO.CreditorRegistryBO.GetNextNumberLine(_manProcId, _
                                                                queue, part, Guid.Empty, transaction)
            rrRow.contact_id = contactID
            rrRow.date_in = ccRow.claim_date
            ccDs.CreditorRegistry.AddCreditorRegistryRow(rrRow)
        Else

            'существуют кредиторы и процедура с таким номером очереди
            '----------------------------------------------------------
            ccRow.registry_id = ccDs.CreditorRegistry(0).registry_id
        End If
        ccRow.Setclaim_ref_idNull()
        ' The claim's queue is copied from the first registry row in the dataset, which is either
        ' the found row or the one just added.
        ccRow._queue = ccDs.CreditorRegistry(0).queue

        ccDs.CreditorClaim.AddCreditorClaimRow(ccRow)
    End Sub

    ''' <summary>
    ''' Builds one remuneration claim for a contact in the given month and saves it with its
    ''' registry row at once, using a transaction opened here.
    ''' </summary>
    Private Sub CreateCreditorClaim(ByVal contactRow As Data.ContactDS.ContactRow,
                                ByVal part As Byte, ByVal queue As Byte,
                                ByVal procedureRow As Data.ManagerProcedureDS.ManagerProcedureRow,
                                ByVal claimMonth As Date, ByVal amount As Double, ByVal endDate As Date)

        Dim useTransaction As IDbTransaction = Data.DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)

        Dim ccDs As New Data.CreditorRegistryDS
        Dim ccRow As Data.CreditorRegistryDS.CreditorClaimRow = Data.BO.CreditorClaimBO.NewCreditorClaimRow(ccDs)
        ccRow._contact_id = contactRow.contact_id
        ' Дата текущего требования - дата окончания, если она в том же месяце, иначе последний день месяца
        If (endDate.Year = claimMonth.Year AndAlso endDate.Month = claimMonth.Month) Then
            ccRow.claim_date = endDate
        Else
            ccRow.claim_date = New Date(claimMonth.Year, claimMonth.Month, Date.DaysInMonth(claimMonth.Year, claimMonth.Month))
        End If




        'вводим сумму обязательства
        '---------------------------------------------------------------
        ccRow.include = True
        ccRow.manproc_id = _manProcId
        ' The amount is stored rounded to two decimal places.
        ccRow.claim_sum = Math.Round(amount, 2)
        ccRow._part = part
        ccRow._name = contactRow.ContactFullName


        ccRow.number_line = Data.BO.CreditorClaimBO.GetNextNumberLine(_manProcId,
                                                                    queue, part, Guid.Empty,
                                                                    useTransaction)
        ccRow.claim_no = Data.BO.CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, queue, useTransaction)
        '   Определяем вид обязательства
        '-----------------------------------
        Dim getProc As Data.ProcedureDS.ProcedureRow = Data.BO.ProcedureBO.GetById(_procedureTypeId,
                                                                                  useTransaction, Nothing).Procedure(0)
        ' The commitment text depends on the parent procedure type; with no parent, or a parent
        ' not listed here, commitment stays unset.
        If Not (getProc.Isparent_idNull) Then
            If (getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) OrElse
              getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
                ccRow.commitment = "Вознаграждение конкурсного управляющего"
            ElseIf (getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.ObservationNew)) Then
                ccRow.commitment = "Вознаграждение временного управляющего"
            ElseIf (getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.PropertyRealization)) Then
                ccRow.commitment = "Вознаграждение финансового управляющего"
            ElseIf (getProc.parent_id = Data.DBCommon.GetGuid(Data.DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
                ccRow.commitment = "Вознаграждение внешнего управляющего"
            End If
        End If


        Dim cdsTemp = Data.BO.ContactBO.GetById(procedureRow.contact_id, useTransaction, Nothing)
        Dim _Lastname = String.Empty

        ' The surname is put in the nominative case by the declension library, falling back to the
        ' contact's full name when that gives an empty string.
        _Lastname = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(cdsTemp.Contact.Item(0).lastname, Domain.Declension.Padezh.Nominative)
        If _Lastname = String.Empty Then _Lastname = cdsTemp.Contact.Item(0).ContactFullName
        ' The basis reads "Определение" when either founding document is a definition, "Решение"
        ' when the assignment document is a solution, and stays unset otherwise.
        If (_generalTab2.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition OrElse _generalTab2.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition) Then

            ccRow.reason = "Определение " & _Lastname & " по делу № " & procedureRow.verdict_id & " от " & ccRow.claim_date
        ElseIf (_generalTab2.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution) Then
            ccRow.reason = "Решение " & _Lastname & " по делу № " & procedureRow.verdict_id & " от " & ccRow.claim_date
        End If


        '   Проверка на наличие требований
        '----------------------------------
        Data.BO.CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, ccRow._contact_id,
                                                ccDs, False, useTransaction)

        ' Same registry lookup-or-create step as in AddClaimRow, but on a fresh dataset, so it
        ' checks only the stored registry rows.
        If ccDs.CreditorRegistry.Count = 0 Then
            'Регистра для этого требования не найдено
            '----------------------------------------------------------
            Dim rrRow As Data.CreditorRegistryDS.CreditorRegistryRow =
                Data.BO.CreditorRegistryBO.NewCreditorRegistryRow(ccDs)
            ccRow.registry_id = rrRow.registry_id
            rrRow.manproc_id = _manProcId
            rrRow.queue = queue
            rrRow.part = part
            rrRow.creditor_no = Data.BO.CreditorRegistryBO.GetNextCreditorNumber(
                _manProcId, contactRow.contact_id, useTransaction)
            rrRow.number_line = Data.BO.CreditorRegistryBO.GetNextNumberLine(_manProcId,
                                                                            queue, part, Guid.Empty,
                                                                            useTransaction)
            rrRow.contact_id = contactRow.contact_id
            rrRow.date_in = ccRow.claim_date
            ccDs.CreditorRegistry.AddCreditorRegistryRow(rrRow)
        Else
            'The registry for the creditor already exists
            '----------------------------------------------------------
            ccRow.registry_id = ccDs.CreditorRegistry(0).registry_id
        End If
        ccRow.Setclaim_ref_idNull()
        ccRow._queue = ccDs.CreditorRegistry(0).queue
        ccDs.CreditorClaim.AddCreditorClaimRow(ccRow)
        ' Writes the claim and any new registry row on the transaction opened at the start of this
        ' method.
        Data.BO.CreditorClaimBO.Create(ccDs, "", useTransaction)
    End Sub

    ''' <summary>
    ''' Either builds the folder tree for the procedure or moves its folder from the previous
    ''' manager's storage to the current manager's.
    ''' </summary>
    Private Sub MoveProcedureFolders(ByVal managerProcedureRow As Data.ManagerProcedureDS.ManagerProcedureRow,
                         ByVal _isClaim As Boolean, ByVal originManagerID As Guid)

        '   Копирование документов в файловое хранилище
        '-------------------------------------------------

        If (_formMode = 1 OrElse _formMode = 3) Then
            'create folder structure for the procedure
            '---------------------------------------------------------
            Dim mp As New ManagerProcedureSerialization.ManProcGeneralTab()
            Try
                ' The procedure type is read from the General tab's browser content as JSON; on
                ' failure the error is logged and the default object is kept.
                mp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ManagerProcedureSerialization.ManProcGeneralTab)(CStr(wbMainInfo.InvokeScript("return window.getContentFromTab();")))
            Catch ex As Exception
                _log.ErrorFormat("Ошибка при получении данных с вкладки 'Общая информация'")
            End Try

            Dim prType As Guid = mp.ProcedureType.TypeId

            Dim teamFolderPath =
                Data.BO.FileStorageBO.GetProcedureFolderPath(_managerId, _deptorId, prType, Nothing)
            ' The procedure folder and one subfolder per selected key are created only when
            ' missing, so repeated calls leave existing folders as they are.
            If (Not IO.Directory.Exists(teamFolderPath)) Then IO.Directory.CreateDirectory(teamFolderPath)
            For Each item In _selectedKeys
                Dim intoFolderPath As String = IO.Path.Combine(teamFolderPath, item)
                If (Not IO.Directory.Exists(intoFolderPath)) Then IO.Directory.CreateDirectory(intoFolderPath)
            Next

            ' The correspondence folder is created from the procedure id after the tree is in
            ' place.
            Data.BO.FileStorageBO.CreateCorespondenceFolder(managerProcedureRow.manproc_id, Nothing)
        ElseIf (_isClaim) Then
            'переносим папку процедуры в папку нового управляющего
            '-----------------------------------------------------
            Dim originFolderPath As String =
                Data.BO.FileStorageBO.GetProcedureFolderPath(originManagerID, managerProcedureRow.deptor_id,
                                                             managerProcedureRow.procedure_id, Nothing)
            ' Both paths share debtor and procedure type and differ only by manager, so the folder
            ' keeps its name under the new manager.
            Dim destFolderPath As String =
                Data.BO.FileStorageBO.GetProcedureFolderPath(_managerId, managerProcedureRow.deptor_id,
                                                             managerProcedureRow.procedure_id, Nothing)

            Dim prDocsTeamPath As String = Data.BO.FileStorageBO.GetManagerFolderPath(_managerId, Nothing)

            Try
                ' The manager's root folder is created first so the destination's parent exists; a
                ' missing source folder means nothing is moved.
                If (Not IO.Directory.Exists(prDocsTeamPath)) Then IO.Directory.CreateDirectory(prDocsTeamPath)
                If (IO.Directory.Exists(originFolderPath)) Then IO.Directory.Move(originFolderPath, destFolderPath)


            Catch ex As Exception
                ' A failed move, including one where the destination already exists, is logged and
                ' the user is shown both paths to copy the folder by hand.
                _log.Error("Ошибка при переносе папки процедуры в папку нового управляющего", ex)
                Common.Alert.Warning(Me, "При переносе директории процедуры в папку нового управляющего произошла ошибка." &
                    Environment.NewLine & "Для восстановления нормальной работы файлового хранилища скопируйте директорию " &
                              Environment.NewLine & """" & originFolderPath & """" & Environment.NewLine &
                              "в директорию " &
                              Environment.NewLine & """" & destFolderPath & """" & Environment.NewLine &
                              "с помощью средств операционной системы вашего компьютера.")
            End Try
        End If
    End Sub

#End Region
#End Region

End Class
End Namespace
