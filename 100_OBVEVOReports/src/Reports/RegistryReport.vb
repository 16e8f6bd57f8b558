' Builds creditor-registry report data. GetHistoryList takes the root claims dated on or before a
' cut-off date and collects their history rows. It leaves out actions whose linked outcome is
' unconfirmed and copies claim attributes onto each row. It also computes percents and remaining
' sums, and adds a synthetic row for a root claim with no kept history when the exclusion helper
' supplies one. GetCreditorClaimList splits queue claims into included or excluded ones by the
' root claim's exclusion date. The totals methods sum claimed and paid amounts, and
' GetClaimSumPaid fills a claim's paid and rest figures through FillClaimSumPaid, GetSumPaid and
' GetHistorySumPaid.
Imports OBVEVO.Reports
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports Data = OBVEVO.Data


Namespace Global.Reports
Class RegistryReport

    ''' <summary>
    ''' Shared logger used by TotalSumPaid to write Warn-level entries at the start and end of each
    ''' calculation.
    ''' </summary>
    Private Shared ReadOnly log As ILog = OptimizationLog.Log

    ''' <summary>
    ''' Выбираем все записи вместе с историей
    ''' </summary>
    ''' <param name="args">Аргументы запроса</param>
    ''' <param name="queueType">Тип запрашиваемой очереди</param>
    ''' <param name="processTypeId">Вид процесса</param>
    ''' <param name="filterByAction">Фильтровать по последнему действию</param>
    ''' <param name="beforeDate1">Дата до которой нужно проверять наличие действий</param>
    ''' <param name="creditorClaims">Список заявок</param>
    ''' <param name="creditorClaimsAll">Список операций для проверки подтверждения погашений</param>
    ''' <param name="includeLastAction">Флаг, указывающий на то нужно ли возвращать аттрибут Последнего действия</param>
    Public Shared Function GetHistoryList(args As RegistryTotalsArgs,
                                          processTypeId As Byte, queueType As Byte, filterByAction As Boolean, beforeDate1 As Date,
                                          creditorClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow),
                                          creditorClaimsAll As IEnumerable(Of Outcome),
                                          Optional includeLastAction As Boolean = True,
                                          Optional trans As IDbTransaction = Nothing) As IEnumerable(Of CreditorRegistryDS.CreditorClaimHistoryRow)

        ' Получаем все заявки на указанную дату
        Dim creditorClaims_AtBeforeDate1 = From claim In creditorClaims Where claim.date_in <= beforeDate1
        ' Root claims are derived only from claims dated on or before beforeDate1, so later claims
        ' never produce history rows here.
        Dim rootClaims = RegistryFacade.GetRootClaims(creditorClaims_AtBeforeDate1)

        ' Заполняем таблицу CreditorClaimHistory действиями заявок
        Dim cr_ds As New CreditorRegistryDS

        ' Get history for all claims
        Data.BO.CreditorClaimHistoryBO.GetList(args.ManProcId, cr_ds, trans)

        ' Result list holding rows of the shared cr_ds table, which the loop modifies in place
        ' rather than copying.
        Dim histories = New List(Of CreditorRegistryDS.CreditorClaimHistoryRow)

        ' With no root claims the list stays empty but still goes through
        ' SetNumberLineForExcludedRows.
        If rootClaims.Any Then
            ' Looked up once per call; it is only needed for the creditor reference below.
            Dim isBuilder = Data.BO.DeptorBO.IsBuilder(args.DeptorId, trans)


            For Each rootClaim In rootClaims
                Dim rootClaimId = rootClaim.root_id
                Dim claim_histories = New CreditorRegistryDS

                ' Per-root filter over the history loaded for the whole process: rows of this root
                ' claim whose date_in and date_paid are both on or before beforeDate1.
                Dim deptorHistories = (From h As CreditorRegistryDS.CreditorClaimHistoryRow In cr_ds.CreditorClaimHistory
                                       Where h.claim_id = rootClaimId AndAlso h.date_paid <= beforeDate1 AndAlso h.date_in <= beforeDate1 Select h).ToList

                'Получаем вместо номера контактного лица, номер кредиторки(для отдельных ПУ)
                Dim creditorNum = String.Empty
                ' creditorNum is filled only when both includeLastAction and filterByAction are
                ' set; otherwise it stays empty and the rows' _creditor_ref is left unchanged.
                If includeLastAction Then
                    If filterByAction Then
                        creditorNum = RegistryFacade.GetCreditorRef(rootClaim.claim_ref_id, isBuilder, (Not rootClaim.Isclaim_group_idNull()))
                    End If
                End If
                ' Counts rows actually kept for this root. A skipped row never reaches the
                ' increment, so i also tells, after the loop, whether anything was kept.
                Dim i As Integer = 0
                For Each his As CreditorRegistryDS.CreditorClaimHistoryRow In deptorHistories
                    If Not his.Isoutcome_idNull() Then
                        Dim foundOutcome As Outcome = creditorClaimsAll.Where(Function(e) e.Id = his.outcome_id).FirstOrDefault()
                        ' An action is skipped if its outcome is type 2 and not confirmed as
                        ' outcome, or type 3 and unconfirmed in its direction. For example, type 3
                        ' with Amount 500 and IsConfirmedIncome False is skipped, while Amount 0
                        ' is never skipped. A missing outcome keeps the row.
                        If foundOutcome IsNot Nothing AndAlso ((foundOutcome.TransactionType = 2 AndAlso Not foundOutcome.IsConfirmedOutcome) OrElse
                                                          (foundOutcome.TransactionType = 3 AndAlso ((foundOutcome.Amount < 0 AndAlso Not foundOutcome.IsConfirmedOutcome) OrElse
                                                                                                (foundOutcome.Amount > 0 AndAlso Not foundOutcome.IsConfirmedIncome)))) Then
                            Continue For
                        End If
                    End If

                    ' If the next action in the chain is not among this root's filtered rows, for
                    ' instance because it is dated after beforeDate1, the row's note is cleared.
                    If Not his.Isnext_idNull() Then
                        Dim nextHistoryId = his.next_id
                        If Not deptorHistories.Exists(Function(a) a.hist_id = nextHistoryId) Then
                            his.SetnoteNull()
                        End If
                    End If

                    ' Заполняем поля:
                    his._contact_id = rootClaim._contact_id
                    If Not rootClaim.Is_creditor_noNull() Then
                        his._creditor_no = rootClaim._creditor_no
                    End If
                    his._claim_no = rootClaim.claim_no
                    If creditorNum <> String.Empty Then
                        his._creditor_ref = creditorNum
                    End If

                    'Расчитываем проценты
                    If includeLastAction Then
                        ' Percent is computed only for root history rows, where root_id equals
                        ' hist_id, with a new calculator for each such row.
                        If his.root_id = his.hist_id Then
                            Dim totlaCalculator = New RegistryTotalsCalculator(args)
                            his.percent = totlaCalculator.CalcHistoryPercent(his, processTypeId, Data.BO.CreditorClaimBO.RevertClaimPart(processTypeId, queueType))
                        End If
                    End If

                    ' Matches the final element of deptorHistories only when no earlier row was
                    ' skipped, since i counts kept rows; exclusion data is then filled onto that
                    ' row.
                    If i = deptorHistories.Count - 1 Then
                        RegistryFacade.FillExcludeData(his, claim_histories, beforeDate1, rootClaim.root_id, creditorClaims.ToList())
                    End If

                    ' Добавляем строку в список
                    histories.Add(his)
                    i += 1
                Next

                'Выбираем все записи по текущей заявке
                deptorHistories = (From a In histories Where a.claim_id = rootClaimId Select a).ToList

                ' Claims of this root as of beforeDate1, used below to compute remaining sums.
                Dim claims = From a In creditorClaims_AtBeforeDate1 Where a.root_id = rootClaimId Select a

                ' deptorHistories was just rebuilt from histories, so skipped actions take no part
                ' in the rest-sum calculation.
                Dim rootHistories = RegistryFacade.GetRootHistories(deptorHistories)

                ' Rest sums are assigned in date_in order; the final flag is True only for process
                ' types 11 through 15.
                For Each his In rootHistories.OrderBy(Function(h) h.date_in)
                    his.sum_rest = RegistryTotalsCalculator.GetRestSumByHistoryId(deptorHistories, claims,
                                                                                  his.date_in, his.date_paid, his.hist_id,
                                                                                  (processTypeId >= 11 AndAlso processTypeId <= 15))
                Next

                ' No history row was kept for this root. The row is then taken from
                ' FillExcludeData, and the code after a True result reads histRow's fields, so it
                ' relies on that call having supplied the row.
                If i <= 0 Then
                    Dim histRow As CreditorRegistryDS.CreditorClaimHistoryRow = Nothing

                    If RegistryFacade.FillExcludeData(histRow, claim_histories, beforeDate1, rootClaim.root_id, creditorClaims.ToList()) Then

                        ' The synthetic row uses Guid.Empty as hist_id, and both of its dates are
                        ' set to the exclusion date so it sorts on that date.
                        histRow.hist_id = Guid.Empty
                        histRow.claim_id = rootClaim.root_id
                        histRow.date_in = histRow._exclude_date
                        histRow.date_paid = histRow._exclude_date


                        ' The same claim attributes are copied here as in the main loop, so
                        ' synthetic rows match real ones.
                        histRow._contact_id = rootClaim._contact_id
                        If Not rootClaim.Is_creditor_noNull() Then
                            histRow._creditor_no = rootClaim._creditor_no
                        End If
                        histRow._claim_no = rootClaim.claim_no
                        If creditorNum <> String.Empty Then
                            histRow._creditor_ref = creditorNum

                        End If

                        histories.Add(histRow)
                    End If

                End If
            Next

        End If
        ' Line numbering runs once over the combined rows of every root claim.
        RegistryFacade.SetNumberLineForExcludedRows(histories)
        Return histories
    End Function

    ''' <summary>
    ''' Получаем заявки по очереди, включенные или исключенные на дату
    ''' </summary>
    ''' <param name="processTypeId">Вид процесса</param>
    ''' <param name="queueType">Код очереди</param>
    ''' <param name="date1">Дата начала периода</param>
    ''' <param name="includeExcluded">Выбирать исключенные заявки, иначе только включенные</param>
    Public Shared Function GetCreditorClaimList(args As RegistryTotalsArgs,
                                                processTypeId As Byte, queueType As Byte, date1 As Date, includeExcluded As Boolean) As IList(Of CreditorRegistryDS.CreditorClaimRow)
        ' No transaction is passed; the whole queue list for date1 is loaded and then filtered in
        ' memory.
        Dim creditorClaims = RegistryFacade.GetCreditorClaimListByQueue(args, processTypeId, queueType, date1, Nothing)
        Dim resultList = New List(Of CreditorRegistryDS.CreditorClaimRow)

        For Each claim In creditorClaims
            Dim rootId = claim.root_id
            ' The root is searched only within the same queue list. A claim whose root is absent
            ' is dropped from both the included and excluded results.
            Dim root = creditorClaims.FirstOrDefault(Function(e) e.claim_id = rootId)
            If root Is Nothing Then
                Continue For
            End If
            ' считаем что заявка ещё включена, если дата исключения не задана или позже даты, на которую формируется отчёт
            Dim isIncluded = root.Isexclude_dateNull OrElse root.exclude_date > date1

            ' Adds the claim when its state matches the request. Example: exclude_date 10.03 and
            ' date1 01.03 make it included, so it is added only when includeExcluded is False.
            If (includeExcluded AndAlso Not isIncluded) OrElse (Not includeExcluded AndAlso isIncluded) Then resultList.Add(claim)
        Next
        Return resultList

    End Function

    ''' <summary>
    ''' Sums sum_paid over root history rows up to date1, with filterByAction set only for process
    ''' type 3 with queue 3. Percents and the creditor reference are not computed, and the Decimal
    ''' total is returned as Double.
    ''' </summary>
    Public Shared Function TotalSumPaid(args As RegistryTotalsArgs, processTypeId As Byte, queueType As Byte, date1 As Date,
                                        creditorClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow),
                                        creditorClaimsAll As IEnumerable(Of Outcome)) As Double
        Try
            log.WarnFormat("{3}Начали подсчитывать сумму погашений TotalSumPaid({0},{1},{2}", processTypeId, queueType, date1.ToString("dd.MM.yyyy"), vbTab)
            Dim histories = RegistryFacade.GetRootHistories(
                    GetHistoryList(args, processTypeId, queueType, (processTypeId = 3 AndAlso queueType = 3), date1, creditorClaims, creditorClaimsAll, False, Nothing)
                )
            ' Assigning Nothing to a Decimal gives 0, so the sum starts from zero.
            Dim sum_paid As Decimal = Nothing
            If histories.Any Then
                For Each his In histories
                    ' A root history row counts only if its claim_id is the root_id of some passed
                    ' claim.
                    If creditorClaims.Any(Function(a) a.root_id = his.claim_id) Then
                        sum_paid += his.sum_paid
                    End If
                Next
            End If
            log.WarnFormat("{3}Закончили подсчитывать сумму погашений TotalSumPaid({0},{1},{2}", processTypeId, queueType, date1.ToString("dd.MM.yyyy"), vbTab)

            Return sum_paid
        Catch ex As Exception
            ' Any failure, including inside GetHistoryList, is rethrown wrapped with the original
            ' exception kept as inner.
            Throw New BOException("Ошибка при получении суммы погашений", ex)
        End Try
    End Function

    ''' <summary>
    ''' Общая сумма требований (групповые заявки учитываются один раз)
    ''' </summary>
    Public Shared Function TotalClaimSum(creditorClaims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)) As Decimal
        ' Remembers groups already counted, so a group is summed once. Archived members return 0
        ' without registering the group. Example: group G with rows archived, active, active gives
        ' 0, counted, 0.
        Dim groupIds = New List(Of Guid)
        Return creditorClaims.Sum(Function(claim) As Decimal
                                      If Not claim.Isclaim_group_idNull() Then
                                          If Not groupIds.Contains(claim.claim_group_id) AndAlso Not claim.is_archive Then
                                              groupIds.Add(claim.claim_group_id)
                                          Else
                                              Return 0D
                                          End If
                                      End If
                                      ' For status 1 the amount paid as of now is taken from the
                                      ' history business object instead of claim_sum.
                                      If Not claim.IsstatusNull() AndAlso claim.status = 1 Then
                                          Return Data.BO.CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, DateTime.Now, claim.root_id, True)
                                      Else
                                          Return claim.claim_sum
                                      End If
                                  End Function)
    End Function

    ''' <summary>
    ''' Сумма погашений по заявке на дату
    ''' </summary>
    Public Shared Function GetClaimSumPaid(claimId As Guid, date1 As Date, outcomes As IEnumerable(Of Outcome)) As Decimal
        Dim cr_ds As New CreditorRegistryDS
        ' Loads the claim by id and works on the first row of the loaded table.
        Data.BO.CreditorClaimBO.GetById(claimId, cr_ds, Nothing, Nothing)
        FillClaimSumPaid(cr_ds.CreditorClaim(0), date1, outcomes)
        Return cr_ds.CreditorClaim(0)._sum_paid
    End Function

    ''' <summary>
    ''' Totals history rows through GetHistorySumPaid, so rows with unconfirmed outcomes add
    ''' nothing.
    ''' </summary>
    Public Shared Function GetSumPaid(histories As IEnumerable(Of CreditorRegistryDS.CreditorClaimHistoryRow), outcomes As IEnumerable(Of Outcome)) As Decimal
        Dim sum As Decimal
        For Each his In histories
            sum += GetHistorySumPaid(his, outcomes)
        Next
        Return sum
    End Function

    ''' <summary>
    ''' Сумма погашения по действию, неподтверждённые списания не учитываются
    ''' </summary>
    Public Shared Function GetHistorySumPaid(his As CreditorRegistryDS.CreditorClaimHistoryRow, outcomes As IEnumerable(Of Outcome)) As Decimal
        ' Only an outcome found in the list and not confirmed zeroes the row. Unlike the filter in
        ' GetHistoryList, transaction type and income confirmation are not checked here.
        If Not his.Isoutcome_idNull() Then
            Dim foundOutcome As Outcome = outcomes.FirstOrDefault(Function(e) e.Id = his.outcome_id)
            If foundOutcome IsNot Nothing AndAlso Not foundOutcome.IsConfirmedOutcome Then
                Return 0D
            End If
        End If
        Return his.sum_paid
    End Function

    Private Shared Sub FillClaimSumPaid(claim As CreditorRegistryDS.CreditorClaimRow, date1 As Date, outcomes As IEnumerable(Of Outcome))
        Try
            ' The DAO is built on the shared connection, and its select-all command is reused with
            ' an added date filter.
            Dim historyDao As New DAO.CreditorClaimHistoryDAO(DB.g_Connection)
            historyDao.oleDBDA.SelectCommand = historyDao.SelectAllCommand
            Dim cr_ds As CreditorRegistryDS
            Dim claimHistories As IEnumerable(Of CreditorRegistryDS.CreditorClaimHistoryRow)
            ' Strictly earlier than date1, whereas GetHistoryList keeps rows dated on the cut-off
            ' date itself.
            historyDao.oleDBDA.SelectCommand.CommandText &= " WHERE date_paid<?"
            historyDao.oleDBDA.SelectCommand.AddWithValue("@date_paid", DBCommon.DBValue(date1))
            historyDao.oleDBDA.SelectCommand.AddWithValue("@root_id", DBCommon.DBValue(Guid.Empty))
            cr_ds = New CreditorRegistryDS
            historyDao.oleDBDA.Fill(cr_ds)
            ' The loaded rows are narrowed in memory to root histories belonging to this claim's
            ' root.
            claimHistories = RegistryFacade.GetRootHistories(cr_ds.CreditorClaimHistory).Where(Function(h) h.claim_id = claim.root_id)
            ' Adds to the claim's existing _sum_paid rather than replacing it.
            claim._sum_paid += GetSumPaid(claimHistories, outcomes)
            If Not claim.Isclaim_group_idNull() Then
                Dim group_ds As New CreditorRegistryDS
                Data.BO.CreditorClaimHistoryBO.GetListHistoryForGroupClaims(date1, group_ds, Nothing)
                ' For group claims, the last actions (next_id null) of the other claims in the
                ' same group are added as well.
                claimHistories = group_ds.CreditorClaimHistory.Where(Function(h) h.Isnext_idNull() AndAlso h._claim_group_id = claim.claim_group_id AndAlso h.claim_id <> claim.root_id)
                claim._sum_paid += GetSumPaid(claimHistories, outcomes)
            End If
            ' Example: claim_sum 1000 and paid 250 give rest 750, paid percent 25.00 and rest
            ' percent 75.00.
            claim._sum_rest = claim.claim_sum - claim._sum_paid
            ' When claim_sum is zero or negative, both percents are left untouched, which avoids
            ' dividing by zero.
            If claim.claim_sum > 0 Then
                claim._paid_percent = Math.Round(claim._sum_paid / claim.claim_sum * 100, 2)
                claim._rest_percent = CDbl(Math.Round(claim._sum_rest / claim.claim_sum * 100, 2))
            End If
        Catch ex As Exception
            Throw New BOException("Ошибка при получении суммы погашения", ex)
        End Try
    End Sub
End Class
End Namespace
