' Builds HTML table fragments for print-form templates: one table lists procedure team members
' with their main and additional contracts, and the other lists current creditor claims by queue
' with totals. The claims path runs from GetCurrentClaimsTable to GetBindCreditorClaims, which
' folds award groups into the output list and starts the sums. RemoveKdlDuplicate then filters the
' bound claims, AggregateByCommitment or GroupNameAward groups them, and the rows are rendered
' queue by queue. The output list and both running sums pass ByRef through these steps, so each
' step adds to what earlier steps produced, and the totals row must come last.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures


Partial Public MustInherit Class BaseGenerator

#Region "Подстановки в шаблон печатных форм"

    ''' <summary>
    ''' Формирование таблицы участников процедуры с их договорами.
    ''' </summary>
    ''' <returns>Строка html-таблицы.</returns>
    Protected Function GetTeamTableForPhysical(isFinReport As Boolean, mpTeamDS As ManagerProcedureTeamDS,
                                               Optional isReportOnDate As Boolean = False) As String
        Dim sb As New StringBuilder()
        For Each item In mpTeamDS.ManagerProcedureTeam
            ' span counts the table rows one member occupies: the main row, one per additional
            ' contract and one for termination. For example, two additional contracts plus a
            ' terminated contract give 2 + 1 + 1 = 4, rendered as rowspan='4'.
            Dim span As Integer = 1
            Dim contractsList = New List(Of AdditionalContractInfo)

            'Если для кредитора заявлены доп. договоры или учитывается расторжение основного договора
            'устанавливаем нужное значение
            If Not item.Isadditional_contractNull Then
                ' The JSON may deserialize to Nothing, for example from the literal null; span
                ' then stays 1, and the Nothing check below skips the follow-up rows.
                contractsList = JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(item.additional_contract)
                If contractsList IsNot Nothing Then
                    span = contractsList.Count() + 1
                End If
            End If

            If item.is_terminated Then
                span += 1
            End If

            ' No attribute is written for a single row, so members without extra rows get bare
            ' cells.
            Dim rowspan = CStr(IIf(span = 1, String.Empty, " rowspan='" & span.ToString() & "'"))

            Dim dateAttr = String.Empty
            ' Red text marks members with no document date, and only in on-date reports.
            If item.Isdoc_dateNull Then
                If isReportOnDate Then
                    dateAttr = " style=""color:red"""
                End If
            End If

            sb.Append("<tr>")

            sb.AppendFormat("<td{0}{1}>", rowspan, dateAttr).Append(HttpUtility.HtmlEncode(item.description)).Append("</td>")

            sb.AppendFormat("<td{0}{1}>", rowspan, dateAttr).Append(HttpUtility.HtmlEncode(StringUtils.FullName(item.firstname, item.middlename, item.lastname))).Append("</td>")

            ' Financial reports have an extra column, left empty here; it spans all the member's
            ' rows so the columns that follow stay aligned.
            If isFinReport Then
                sb.AppendFormat("<td{0}></td>", rowspan)
            End If

            Dim contract = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(item)
            Dim amount = ManagerProcedureTeamBO.SafeGetContractAmount(item)

            ' Contract and amount cells carry no rowspan, because these two columns are the ones
            ' filled again on the follow-up rows below.
            sb.AppendFormat("<td{0}>", dateAttr).Append(contract).Append("</td>")

            sb.AppendFormat("<td align=""center""{0}>", dateAttr).Append(amount).Append("</td>")

            sb.AppendFormat("<td{0}{1}>", rowspan, dateAttr).Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetPaymentSource(item)))
            sb.Append("</td>")

            sb.Append("</tr>")

            'С новой строки выводим информацию о доп. договорах
            If contractsList IsNot Nothing Then
                ' Each follow-up row has just two cells, which fill the contract and amount
                ' columns left open by the spanned cells.
                For Each contractInfo As AdditionalContractInfo In contractsList
                    sb.Append("<tr>")
                    sb.Append("<td>")
                    Dim contractNumber = "№ " & contractInfo.NumberContract
                    contractNumber = contractNumber & " от "
                    contractNumber = contractNumber & contractInfo.DateContract
                    contractNumber = contractNumber & AddInterestRate(contractInfo, item)
                    sb.Append(contractNumber)
                    sb.Append("</td>")
                    sb.Append("<td align=""center"">").Append(ManagerProcedureTeamBO.SafeGetAdditionalContractAmount(contractInfo.Amount, contractInfo.PaymentType,
                        contractInfo.Regularity)).Append("</td>")
                    sb.Append("</tr>")
                Next
            End If

            'С новой строки выводим информацию о расторжении договора
            Dim infoOnTerminationOfContract = ManagerProcedureTeamBO.GetInfoOnTerminationOfContract(item)
            ' The termination note spans the contract and amount columns with colspan 2.
            If Not String.IsNullOrEmpty(infoOnTerminationOfContract) Then
                sb.Append("<tr>")
                sb.Append("<td colspan='2'>")
                sb.Append(infoOnTerminationOfContract)
                sb.Append("</td>")
                sb.Append("</tr>")
            End If
        Next
        ' With no members, a placeholder row of dashes keeps the table shape: six cells for
        ' financial reports and five otherwise, matching the columns written above.
        If mpTeamDS.ManagerProcedureTeam.Count = 0 Then
            If isFinReport Then
                sb.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
            Else
                sb.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
            End If
        End If


        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the current-claims table body: gathers the claims, filters and aggregates them into
    ''' creditorClaims while summing claimed and confirmed amounts, then writes each queue's header
    ''' and rows and a final totals row.
    ''' </summary>
    Private Function GetCurrentClaimsTable(inThousands As Boolean, firstQueueHeader As String, secondQueueHeader As String,
                                           thirdQueueHeader As String, fourthQueueHeader As String, fifthQueueHeader As String) As String
        Dim sb As StringBuilder = New StringBuilder()
        Dim claimSumInt As Decimal = 0
        Dim confirmedSumInt As Decimal = 0
        ' When inThousands is set, totals are divided by 1000 and shown with three decimals; for
        ' example, 2500 prints as 2.500, using the current culture's separators.
        Dim dividerNum As Integer = 1
        Dim format = "{0:#,0.00}"

        If (inThousands) Then
            dividerNum = 1000
            format = "{0:#,0.000}"
        End If

        'Получение полного списка текущих требований
        Dim creditorClaimDs As New CreditorRegistryDS()
        CreditorClaimBO.GetListCurrent(Me.ManProcID, creditorClaimDs, 0, True, True)

        'Получение информации по ПУ
        Dim mp = ManagerProcedureBO.GetByManProcId(Me.ManProcID).ManagerProcedure(0)

        Dim creditorClaims As List(Of CreditorClaimRow) = New List(Of CreditorClaimRow)()
        ' creditorClaims starts empty and both sums start at zero; the award step can already add
        ' aggregated rows and amounts to them by reference.
        Dim bindCreditCraims = GetBindCreditorClaims(creditorClaimDs, creditorClaims, claimSumInt, confirmedSumInt)

        'Объединяем требования, попавшие в основные очереди
        RemoveKdlDuplicate(bindCreditCraims, mp)

        If Settings.Instance.AGroupCreditorCurClaim Then
            'Агрегация требований по очередям и обязательствам
            AggregateByCommitment(bindCreditCraims, mp, creditorClaims, claimSumInt, confirmedSumInt)
        Else
            GroupNameAward(bindCreditCraims, creditorClaims, claimSumInt, confirmedSumInt)
        End If

        ' Each header string is inserted verbatim before its queue's rows, so headers must carry
        ' their own markup.
        sb.Append(firstQueueHeader)
        AppendRowWithInterestRate(DBCommon.CreditorRegistryQueueType.EleventhQueue, sb, creditorClaims, mp)
        sb.Append(secondQueueHeader)
        AppendRowWithInterestRate(DBCommon.CreditorRegistryQueueType.EleventhProlongQueue, sb, creditorClaims, mp)
        sb.Append(thirdQueueHeader)
        AppendRowWithInterestRate(DBCommon.CreditorRegistryQueueType.TwelfthQueue, sb, creditorClaims, mp)
        sb.Append(fourthQueueHeader)
        AppendRowWithInterestRate(DBCommon.CreditorRegistryQueueType.ThirteenthQueue, sb, creditorClaims, mp)
        ' The fifth queue and its header are written only when a header is supplied.
        If Not String.IsNullOrEmpty(fifthQueueHeader) Then
            sb.Append(fifthQueueHeader)
            AppendRowWithInterestRate(DBCommon.CreditorRegistryQueueType.ThirdQueueWithoutRights, sb, creditorClaims, mp)
        End If

        sb.Append("<tr>")
        ' The label spans four columns for property-realization procedures and five otherwise.
        sb.Append("<td colspan='" & IIf(DBCommon.CheckProcedureType(Me.ProcedureID, DBCommon.ManagerProcedureType.PropertyRealization), "4", "5") & "'>" & "ИТОГО по всем очередям" & "</td>")
        sb.Append("<td align=""right"">" & String.Format(format, Convert.ToDouble(claimSumInt / dividerNum)) & "</td>")
        sb.Append("<td align=""right"">" & String.Format(format, Convert.ToDouble(confirmedSumInt / dividerNum)) & "</td>")
        Dim totalSub As Decimal
        totalSub = claimSumInt - confirmedSumInt
        ' The unconfirmed remainder is clamped at zero: claimed 2500 and confirmed 3000 give -500,
        ' which is shown as 0.
        sb.Append("<td align=""right"">" & String.Format(format, CDbl(IIf(totalSub / dividerNum < 0, 0, totalSub / dividerNum))) & "</td>")
        sb.Append("</tr>")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Rebinds the caller's list to a filtered copy only when the procedure has account
    ''' transactions; otherwise the list stays as it was. A row is kept when credit_reg is null or
    ''' true, and the claim has either no transaction or a transaction with a confirmed outcome. The
    ''' first transaction found for the claim id decides.
    ''' </summary>
    Private Sub RemoveKdlDuplicate(ByRef creditorClaims As List(Of CreditorClaimRow), mp As ManagerProcedureRow)
        Dim accountsDS As AccountDS = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManProcId(mp.manproc_id)
        Dim creditorClaims1 = creditorClaims
        Dim filteredClaims = New List(Of CreditorClaimRow)()

        If accountsDS.AccountTransaction.Count <> 0 Then
            Dim accountTransactions = accountsDS.AccountTransaction.ToList()

            For Each row In creditorClaims.Where(Function(item) item.Iscredit_regNull OrElse item.credit_reg)
                Dim actTrans = accountTransactions.Find(Function(i) i.creditor_claim_id = row.creditor_claim_id)
                If actTrans Is Nothing OrElse actTrans.outcome_is_confirmed Then
                    filteredClaims.Add(row)
                End If
            Next

            creditorClaims = filteredClaims
        End If
    End Sub

    ''' <summary>
    ''' Получить привязанные требования с учетом общего и текущего суммарных значений.
    ''' </summary>
    Private Function GetBindCreditorClaims(creditorClaimDs As CreditorRegistryDS, ByRef creditorClaims As List(Of CreditorClaimRow), ByRef claimSumInt As Decimal, ByRef confirmedSumInt As Decimal) As List(Of CreditorClaimRow)
        Dim bindCreditCraims As List(Of CreditorClaimRow)

        ' In award-grouping mode, manager-award claims are aggregated separately by claim_kdl_id
        ' instead of being returned for the later queue aggregation.
        If Settings.Instance.AGroupAward Then
            ' The patterns match either case ending of each phrase anywhere in the commitment
            ' text, and they are case-sensitive.
            Dim regexTmpAward As String = "вознаграждение\sвременно(го|му)\sуправляюще(го|му).*"
            Dim regexAuctAward As String = "вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*"
            Dim regexFinAward As String = "вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*"

            ' Award rows come from a copy of the whole table, so they are aggregated whatever
            ' their credit_reg value, while the returned list keeps only registered claims.
            Dim creditorClaims_copy = DirectCast(creditorClaimDs.CreditorClaim.Copy(), CreditorRegistryDS.CreditorClaimDataTable)

            Dim counter As Integer = 0

            'Объединение расходов по вознаграждению ВУ.
            Dim tmpAct = creditorClaims_copy.Where(Function(item) item.commitment IsNot Nothing AndAlso Regex.IsMatch(item.commitment, regexTmpAward))
            ' The counter is reset before each award loop, so only the last group of each loop
            ' gets the period.
            Dim tmpGroups As IList = tmpAct.GroupBy(Function(i) i.claim_kdl_id).ToList()
            ' Each group holds one claim_kdl_id; AggregateSum adds it to creditorClaims under a
            ' fixed label and updates both sums. In this loop, the last-group flag also requires
            ' an observation-type procedure.
            For Each tmpGroup As IList(Of CreditorClaimRow) In tmpGroups
                AggregateSum(tmpGroup, claimSumInt, confirmedSumInt, creditorClaims, "Вознаграждение временного управляющего",
                             tmpGroups.Count = counter + 1 AndAlso (DBCommon.CheckProcedureType(ProcedureID, DBCommon.ManagerProcedureType.ObservationNew) OrElse DBCommon.CheckProcedureType(ProcedureID, DBCommon.ManagerProcedureType.Observation)))
                counter += 1
            Next

            'Объединение расходов по вознаграждению КУ.
            counter = 0
            Dim auctAct = creditorClaims_copy.Where(Function(item) item.commitment IsNot Nothing AndAlso Regex.IsMatch(item.commitment, regexAuctAward))
            Dim auctGroups As IList = auctAct.GroupBy(Function(i) i.claim_kdl_id).ToList()
            For Each auctGroup As IList(Of CreditorClaimRow) In auctGroups
                AggregateSum(auctGroup, claimSumInt, confirmedSumInt, creditorClaims, "Вознаграждение конкурсного управляющего",
                             auctGroups.Count = counter + 1)
                counter += 1
            Next

            'Объединение расходов по вознаграждению ФУ.
            counter = 0
            Dim finAct = creditorClaims_copy.Where(Function(item) item.commitment IsNot Nothing AndAlso Regex.IsMatch(item.commitment, regexFinAward))
            Dim finGroups As IList = finAct.GroupBy(Function(i) i.claim_kdl_id).ToList()
            For Each finGroup As IList(Of CreditorClaimRow) In finGroups
                AggregateSum(finGroup, claimSumInt, confirmedSumInt, creditorClaims, "Вознаграждение финансового управляющего",
                             finGroups.Count = counter + 1)
                counter += 1
            Next

            ' Rows matching any award pattern are left out here because they were already
            ' aggregated above, which keeps them from being counted twice.
            bindCreditCraims = creditorClaimDs.CreditorClaim.Where(Function(item) Not item.Iscredit_regNull AndAlso item.credit_reg AndAlso
                                   (item.commitment Is Nothing OrElse
                                    Not (Regex.IsMatch(item.commitment, regexTmpAward) OrElse
                                         Regex.IsMatch(item.commitment, regexAuctAward) OrElse
                                         Regex.IsMatch(item.commitment, regexFinAward)))).ToList()
        Else
            ' Without award grouping, every registered claim goes on to the later aggregation.
            bindCreditCraims = creditorClaimDs.CreditorClaim.Where(Function(item) Not item.Iscredit_regNull AndAlso item.credit_reg).ToList()
        End If

        Return bindCreditCraims
    End Function

    ''' <summary>
    ''' Агрегация требований одной очереди по наименованию обязательства.
    ''' </summary>
    Private Sub AggregateByCommitment(bindCreditCraims As List(Of CreditorClaimRow), mp As ManagerProcedureRow,
                                      ByRef creditorClaims As List(Of CreditorClaimRow),
                                      ByRef claimSumInt As Decimal, ByRef confirmedSumInt As Decimal)
        ' remainingClaims starts as the same list, but each removal rebinds it to a new list, so
        ' the list the outer loop walks is never changed during enumeration.
        Dim remainingClaims = bindCreditCraims
        ' The counter is reset for each queue's groups.
        Dim counter As Integer = 0

        ' Example: claims A and B (queue 11, kdl 5) and C (queue 11, kdl 7). Row A produces the
        ' groups {A,B} and {C}, and only {C}, the last group, gets the flag. All three rows are
        ' then removed, so rows B and C find no groups.
        For Each row In bindCreditCraims
            Dim queue = GetClaimQueue(mp, row)
            Dim sameQueueClaims = remainingClaims.Where(Function(item) GetClaimQueue(mp, item) = queue)
            Dim groups As IList = sameQueueClaims.GroupBy(Function(i) i.claim_kdl_id).ToList()
            counter = 0

            For Each group As IList(Of CreditorClaimRow) In groups
                Dim claimName = group(0).claim
                ' The claim name is passed only when the whole group shares it; mixed groups get
                ' an empty name. The commitment label always comes from the row that started the
                ' pass.
                If group.All(Function(item) item.claim = claimName) Then
                    AggregateSum(group, claimSumInt, confirmedSumInt, creditorClaims, row.commitment, groups.Count = counter + 1, claimName)
                Else
                    AggregateSum(group, claimSumInt, confirmedSumInt, creditorClaims, row.commitment, groups.Count = counter + 1, "")
                End If
                counter += 1

                ' Removing the processed rows means later rows of the same queue find nothing
                ' left, so each claim is aggregated once.
                For Each groupItem In group
                    remainingClaims = remainingClaims.Where(Function(item) item IsNot groupItem).ToList()
                Next
            Next
        Next
    End Sub

#End Region

End Class
