Imports System.Text
Imports OBVEVO.Data
Imports OBVEVO.Data.CreditorRegistryDS
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.Domain.Procedures

''' <summary>
''' The rows of the current-claims table (GetCurrentClaimsTable in BaseGenerator.TeamAndClaimTables): the claims of
''' one queue with the interest rate of each, and the merging of a group of claims into one row.
''' </summary>
Partial Public MustInherit Class BaseGenerator

    ''' <summary>The queue of a current claim, as its registry row stores it.</summary>
    Private Function GetClaimQueue(mp As ManagerProcedureRow, row As CreditorClaimRow) As DBCommon.CreditorRegistryQueueType
        Return CType(row._queue, DBCommon.CreditorRegistryQueueType)
    End Function

    ''' <summary>The bound claims, each one row, counted into the totals.</summary>
    Private Sub GroupNameAward(bindCreditCraims As List(Of CreditorClaimRow), ByRef creditorClaims As List(Of CreditorClaimRow),
                               ByRef claimSumInt As Decimal, ByRef confirmedSumInt As Decimal)
        For Each row In bindCreditCraims
            creditorClaims.Add(row)
            claimSumInt += row.claim_sum
            confirmedSumInt += ConfirmedSum(row)
        Next
    End Sub

    ''' <summary>
    ''' One row for a group of claims: the latest claim carries the group's sums and the name given;
    ''' the last group of the procedure's own award gets the period of the claims.
    ''' </summary>
    Private Sub AggregateSum(group As IList(Of CreditorClaimRow), ByRef claimSumInt As Decimal, ByRef confirmedSumInt As Decimal,
                             ByRef creditorClaims As List(Of CreditorClaimRow), name As String, isLast As Boolean,
                             Optional claimName As String = Nothing)
        If group.Count = 0 Then Return
        Dim ordered = group.OrderBy(Function(c) If(c.Isclaim_dateNull, Date.MinValue, c.claim_date)).ToList()
        Dim r = ordered(ordered.Count - 1)
        Dim confirmed = ordered.Sum(Function(c) ConfirmedSum(c))
        r.claim_sum = ordered.Sum(Function(c) c.claim_sum)
        r._confirmed_sum_paid = confirmed
        r.commitment = name
        If isLast Then
            Dim dates = ordered.Where(Function(c) Not c.Isclaim_dateNull).Select(Function(c) c.claim_date).ToList()
            If dates.Count > 0 Then r.commitment &= " за период с " & dates.Min().ToShortDateString() & " по " & dates.Max().ToShortDateString()
        End If
        If claimName IsNot Nothing Then r.claim = claimName
        creditorClaims.Add(r)
        claimSumInt += r.claim_sum
        confirmedSumInt += confirmed
    End Sub

    Private Shared Function ConfirmedSum(row As CreditorClaimRow) As Decimal
        Return If(row.Is_confirmed_sum_paidNull, 0D, row._confirmed_sum_paid)
    End Function

    ''' <summary>
    ''' The rows of one queue: number, creditor, obligation with its interest rate, grounds, the date
    ''' (not for the sale of a citizen's property), the sum, the confirmed payments and the rest.
    ''' </summary>
    Private Sub AppendRowWithInterestRate(queue As DBCommon.CreditorRegistryQueueType, sb As StringBuilder,
                                          creditorClaims As List(Of CreditorClaimRow), mp As ManagerProcedureRow)
        Dim withDate = Not DBCommon.CheckProcedureType(Me.ProcedureID, DBCommon.ManagerProcedureType.PropertyRealization)
        Dim number = 1
        For Each row In creditorClaims.Where(Function(c) GetClaimQueue(mp, c) = queue)
            Dim confirmed = ConfirmedSum(row)
            Dim commitment = If(row.IscommitmentNull, String.Empty, row.commitment)
            If Not row.Isperc_rateNull AndAlso row.perc_rate <> 0D Then
                commitment &= ", процентная ставка " & row.perc_rate.ToString("0.##") & "%" &
                    If(row.Isperc_periodNull OrElse row.perc_period = "", "", " " & row.perc_period)
            End If
            sb.Append("<tr>")
            sb.Append("<td>").Append(number).Append("</td>")
            sb.Append("<td>").Append(Web.HttpUtility.HtmlEncode(If(row.Is_nameNull, "", row._name))).Append("</td>")
            sb.Append("<td>").Append(Web.HttpUtility.HtmlEncode(commitment)).Append("</td>")
            sb.Append("<td>").Append(Web.HttpUtility.HtmlEncode(If(row.IsclaimNull, "", row.claim))).Append("</td>")
            If withDate Then sb.Append("<td>").Append(If(row.Isclaim_dateNull, "", row.claim_date.ToShortDateString())).Append("</td>")
            sb.Append("<td align=""right"">").AppendFormat("{0:#,0.00}", row.claim_sum).Append("</td>")
            sb.Append("<td align=""right"">").AppendFormat("{0:#,0.00}", confirmed).Append("</td>")
            sb.Append("<td align=""right"">").AppendFormat("{0:#,0.00}", Math.Max(0D, row.claim_sum - confirmed)).Append("</td>")
            sb.Append("</tr>")
            number += 1
        Next
    End Sub

    ''' <summary>The interest of an additional agreement paid as a percentage (", 5 %"); empty for any other pay.</summary>
    Private Function AddInterestRate(contractInfo As AdditionalContractInfo, item As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
        If contractInfo.PaymentType Is Nothing OrElse contractInfo.PaymentType.IndexOf("процент", StringComparison.OrdinalIgnoreCase) < 0 Then Return String.Empty
        If String.IsNullOrWhiteSpace(contractInfo.Amount) Then Return String.Empty
        Return ", " & contractInfo.Amount.Trim() & " %"
    End Function

End Class
