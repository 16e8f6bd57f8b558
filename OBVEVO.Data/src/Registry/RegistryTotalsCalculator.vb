Imports OBVEVO.Data.BO
Imports CreditorClaimRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
Imports CreditorRegistryRow = OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow
Imports CreditorClaimHistoryRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow
Imports CreditorClaimPawnRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow

''' <summary>
''' The totals of the creditors' registry of one procedure as of a date: number of creditors and
''' claims, claimed and repaid sums per queue and part, a repayment's share and the rest of a
''' claim after it, a pledge's share of its claim. A group of co-creditors counts once (its first
''' current claim); a claim ended for what was repaid (status 1) counts with the repaid sum. The
''' lists read for a queue, part and date are kept for the life of the calculator.
''' </summary>
Public Class RegistryTotalsCalculator

    Private ReadOnly _args As RegistryTotalsArgs
    Private ReadOnly _cache As New Dictionary(Of String, Object)
    Private _allClaims As List(Of CreditorClaimRow)

    Public Sub New(ByVal args As RegistryTotalsArgs)
        _args = args
    End Sub

#Region "Lists"

    Private Function Cached(Of T)(ByVal kind As String, ByVal queue As Byte, ByVal code As Byte, ByVal [date] As Date, ByVal load As Func(Of T)) As T
        Dim key As String = String.Join("|", kind, queue, code, [date].ToShortDateString())
        Dim value As Object = Nothing
        If Not _cache.TryGetValue(key, value) Then
            value = load()
            _cache(key) = value
        End If
        Return DirectCast(value, T)
    End Function

    ''' <summary>The claims of the queue and part (1-4 as shown, 0 for all) entered by the date.</summary>
    Private Function GetClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date) As IList(Of CreditorClaimRow)
        Dim code As Byte = If(part = 0, CByte(0), CreditorClaimBO.ConvertClaimPart(queue, part))
        Return Cached("claims", queue, code, [date], Function() RegistryFacade.GetCreditorClaimListByQueue(_args, queue, code, [date]))
    End Function

    ''' <summary>All claims of the procedure, every version.</summary>
    Private Function AllClaims() As List(Of CreditorClaimRow)
        If _allClaims Is Nothing Then _allClaims = CreditorClaimBO.GetAllByManProcId(_args.ManProcId, True).CreditorClaim.ToList()
        Return _allClaims
    End Function

    ''' <summary>
    ''' The claims of the queue and part whose first version is still in the registry at the date
    ''' (stillIn), or was excluded by then.
    ''' </summary>
    Private Function GetClaimsByExclusion(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, ByVal stillIn As Boolean) As List(Of CreditorClaimRow)
        Dim all As List(Of CreditorClaimRow) = AllClaims()
        Dim result As New List(Of CreditorClaimRow)
        For Each claim As CreditorClaimRow In GetClaims(queue, part, [date])
            Dim root As CreditorClaimRow = all.FirstOrDefault(Function(c) c.claim_id = claim.root_id)
            If root Is Nothing Then Continue For
            Dim isIn As Boolean = root.Isexclude_dateNull() OrElse root.exclude_date > [date]
            If isIn = stillIn Then result.Add(claim)
        Next
        Return result
    End Function

    ''' <summary>The current claims of the queue and part: all (onlyCurrent) or those still in the registry at the date.</summary>
    Private Function GetCurrentClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, ByVal onlyCurrent As Boolean) As List(Of CreditorClaimRow)
        If onlyCurrent Then Return RegistryFacade.GetRootClaims(GetClaims(queue, part, [date])).ToList()
        Return RegistryFacade.GetRootClaims(GetClaimsByExclusion(queue, part, [date], True)).ToList()
    End Function

    Private Function GetHistories(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date) As List(Of CreditorClaimHistoryRow)
        Dim code As Byte = If(part = 0, CByte(0), CreditorClaimBO.ConvertClaimPart(queue, part))
        Return Cached("histories", queue, code, [date], Function() RegistryFacade.GetRootHistories(RegistryFacade.GetCreditorClaimHistoryListByQueue(_args, queue, code, queue = 3 AndAlso part = 3, [date], False)))
    End Function

#End Region

#Region "Counts"

    ''' <summary>The creditors of the queue and part with a claim in the registry at the date (onlyCurrent: with any claim).</summary>
    Public Function CountCreditors(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, Optional ByVal onlyCurrent As Boolean = False) As Integer
        Dim creditors As IEnumerable(Of CreditorRegistryRow) = RegistryFacade.GetRootCreditors(Cached("creditors", queue, part, [date], Function() RegistryFacade.GetCreditorRegistryListByQueue(_args, queue, part, [date])))
        Dim claims As List(Of CreditorClaimRow) = If(onlyCurrent, GetClaims(queue, part, [date]).ToList(), GetClaimsByExclusion(queue, part, [date], True))
        Dim count As Integer = 0
        For Each creditor As CreditorRegistryRow In creditors
            Dim own As List(Of CreditorClaimRow) = claims.Where(Function(c) Not c.Isregistry_idNull() AndAlso c.registry_id = creditor.registry_id).ToList()
            If own.Count = 0 Then Continue For
            ' A creditor whose claims were all ended for what was repaid counts only if something was repaid.
            Dim roots As List(Of CreditorClaimRow) = own.Where(Function(c) c.claim_id = c.root_id).ToList()
            If roots.Count > 0 AndAlso roots.All(Function(c) Not c.IsstatusNull() AndAlso c.status = BaseRegistryTotalItem.StatusType.Partly) AndAlso
                Not roots.Any(Function(c) CreditorClaimHistoryBO.GetSumPaid(c.claim_id, Date.Now, c.root_id, True) > 0) Then Continue For
            count += 1
        Next
        Return count
    End Function

    ''' <summary>The claims of the queue and part in the registry at the date; a group of co-creditors counts once.</summary>
    Public Function CountInClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, Optional ByVal onlyCurrent As Boolean = False) As Integer
        Dim groups As New HashSet(Of Guid)
        Dim count As Integer = 0
        For Each claim As CreditorClaimRow In GetCurrentClaims(queue, part, [date], onlyCurrent)
            If claim.Isclaim_group_idNull() Then
                count += 1
            ElseIf (Not onlyCurrent OrElse claim.Isis_archiveNull() OrElse Not claim.is_archive) AndAlso groups.Add(claim.claim_group_id) Then
                count += 1
            End If
        Next
        Return count
    End Function

    ''' <summary>The claims of the queue and part excluded from the registry by the date.</summary>
    Public Function CountExClaims(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date) As Integer
        Return RegistryFacade.GetRootClaims(GetClaimsByExclusion(queue, part, [date], False)).Count()
    End Function

#End Region

#Region "Sums"

    ''' <summary>The claimed sum of the queue and part at the date (a group once; status 1: what was repaid).</summary>
    Public Function TotalSumClaim(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, Optional ByVal onlyCurrent As Boolean = False) As Decimal
        Dim groups As New HashSet(Of Guid)
        Dim total As Decimal = 0
        For Each claim As CreditorClaimRow In GetCurrentClaims(queue, part, [date], onlyCurrent)
            If Not claim.Isclaim_group_idNull() Then
                If (Not claim.Isis_archiveNull() AndAlso claim.is_archive) OrElse Not groups.Add(claim.claim_group_id) Then Continue For
            End If
            If Not claim.IsstatusNull() AndAlso claim.status = BaseRegistryTotalItem.StatusType.Partly Then
                total += CreditorClaimHistoryBO.GetSumPaid(claim.claim_id, Date.Now, claim.root_id, True)
            ElseIf Not claim.Isclaim_sumNull() Then
                total += claim.claim_sum
            End If
        Next
        Return total
    End Function

    ''' <summary>What was repaid by the date on the claims of the queue and part.</summary>
    Public Function TotalSumPaid(ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, Optional ByVal onlyCurrent As Boolean = False) As Double
        Dim histories As List(Of CreditorClaimHistoryRow) = GetHistories(queue, part, [date])
        If histories.Count = 0 Then Return 0
        Dim roots As New HashSet(Of Guid)(GetCurrentClaims(queue, part, [date], onlyCurrent).Select(Function(c) c.root_id))
        Return CDbl(histories.Where(Function(h) Not h.Isclaim_idNull() AndAlso roots.Contains(h.claim_id) AndAlso Not h.Issum_paidNull()).Sum(Function(h) h.sum_paid))
    End Function

    ''' <summary>The parts a queue's total is made of (queue 4: the queues 41-44), or the one part asked.</summary>
    Private Shared Function QueueParts(ByVal queue As Byte, ByVal part As Byte, ByVal withOutOfRegistry As Boolean) As List(Of Byte())
        Dim pairs As New List(Of Byte())
        If part > 0 Then
            pairs.Add({queue, part})
            Return pairs
        End If
        Select Case queue
            Case 1, 2
                pairs.Add({queue, 1})
            Case 41, 42
                If withOutOfRegistry Then pairs.Add({queue, 1})
            Case 3, 10, 50
                For p As Byte = 1 To 4
                    pairs.Add({queue, p})
                Next
            Case 43, 44
                If withOutOfRegistry Then
                    For p As Byte = 1 To 4
                        pairs.Add({queue, p})
                    Next
                End If
            Case 4
                pairs.Add({41, 1})
                pairs.Add({42, 1})
                For Each q As Byte In {CByte(43), CByte(44)}
                    For p As Byte = 1 To 4
                        pairs.Add({q, p})
                    Next
                Next
        End Select
        Return pairs
    End Function

    ''' <summary>The claimed sum of a queue (or of one part), less the part left out when asked.</summary>
    Public Function TotalSumClaimQueue(ByVal queue As Byte, ByVal [date] As Date, Optional ByVal onlyCurrent As Boolean = False, Optional ByVal excludePart As Byte = 0, Optional ByVal part As Byte = 0) As Decimal
        Dim total As Decimal = 0
        For Each pair As Byte() In QueueParts(queue, part, True)
            total += TotalSumClaim(pair(0), pair(1), [date], onlyCurrent)
        Next
        If excludePart > 0 Then total -= TotalSumClaim(queue, excludePart, [date], onlyCurrent)
        Return total
    End Function

    ''' <summary>What was repaid on a queue (or one part) by the date, less the part left out when asked.</summary>
    Public Function TotalSumPaidQueue(ByVal queue As Byte, ByVal [date] As Date, Optional ByVal excludePart As Byte = 0, Optional ByVal part As Byte = 0, Optional ByVal onlyCurrent As Boolean = False) As Double
        Dim total As Double = 0
        For Each pair As Byte() In QueueParts(queue, part, False)
            total += TotalSumPaid(pair(0), pair(1), [date], onlyCurrent)
        Next
        If excludePart > 0 Then total -= TotalSumPaid(queue, excludePart, [date], onlyCurrent)
        Return total
    End Function

#End Region

#Region "Repayments"

    ''' <summary>
    ''' The share a repayment has in the claims it is paid against as they stood on its date: the
    ''' whole queue for the queues with parts (3, 10, 43, 44, 50), the part otherwise. 0 without a sum.
    ''' </summary>
    Public Function CalcHistoryPercent(ByVal history As CreditorClaimHistoryRow, ByVal queue As Byte, ByVal part As Byte) As Decimal
        If history.Issum_paidNull() Then Return 0
        Dim onDate As Date = If(history.Isdate_inNull(), Date.MaxValue, history.date_in)
        Dim total As Decimal = 0
        Select Case queue
            Case 3, 10, 43, 44, 50
                For p As Byte = 1 To 4
                    total += TotalSumClaim(queue, p, onDate)
                Next
            Case Else
                total = TotalSumClaim(queue, part, onDate)
        End Select
        If total = 0 Then Return 0
        Return history.sum_paid / total
    End Function

    ''' <summary>The share of a repayment: calculated for a current repayment, as stored for an archived one.</summary>
    Public Function GetHistoryPercent(ByVal history As CreditorClaimHistoryRow, ByVal queue As Byte, ByVal part As Byte) As Decimal
        If Not history.Isroot_idNull() AndAlso history.root_id = history.hist_id Then Return CalcHistoryPercent(history, queue, part)
        Return If(history.IspercentNull(), 0D, history.percent)
    End Function

    ''' <summary>The rest of the claim after a repayment: calculated for a current repayment, as stored for an archived one.</summary>
    Public Function GetHistorySumRest(ByVal history As CreditorClaimHistoryRow, ByVal histories As IEnumerable(Of CreditorClaimHistoryRow), ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal dateIn As Date, ByVal datePaid As Date, Optional ByVal includeOpenEnded As Boolean = False) As Decimal
        If history.Isroot_idNull() OrElse history.root_id = history.hist_id Then
            Return GetRestSumByHistoryId(histories, claims, dateIn, datePaid, history.hist_id, includeOpenEnded)
        End If
        Return If(history.Issum_restNull(), 0D, history.sum_rest)
    End Function

    ''' <summary>
    ''' The rest of the claim after the given repayment: the claimed sum of the claim's version in
    ''' force at dateIn, less the current repayments entered by then (any, with includeOpenEnded) and
    ''' made by datePaid, in the order they were entered up to the given one.
    ''' </summary>
    Public Shared Function GetRestSumByHistoryId(ByVal histories As IEnumerable(Of CreditorClaimHistoryRow), ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal dateIn As Date, ByVal datePaid As Date, ByVal historyId As Guid, Optional ByVal includeOpenEnded As Boolean = False) As Decimal
        Dim list As List(Of CreditorClaimRow) = claims.ToList()
        Dim candidates As IEnumerable(Of CreditorClaimRow) = list
        If list.Count > 0 AndAlso (list(0).IsincludeNull() OrElse list(0).include) Then
            candidates = list.Where(Function(c) c.Isdate_inNull() OrElse c.date_in <= dateIn)
        End If
        Dim claim As CreditorClaimRow = RegistryFacade.GetRootClaims(candidates).FirstOrDefault()
        If claim Is Nothing Then Return 0
        Dim rest As Decimal = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum)
        Dim inPeriod As IEnumerable(Of CreditorClaimHistoryRow) = histories.Where(Function(h) (includeOpenEnded OrElse h.Isdate_inNull() OrElse h.date_in <= dateIn) AndAlso (h.Isdate_paidNull() OrElse h.date_paid <= datePaid))
        Dim paid As IEnumerable(Of CreditorClaimHistoryRow) = RegistryFacade.GetRootHistories(inPeriod).OrderBy(Function(h) If(h.Isdate_inNull(), Date.MinValue, h.date_in))
        For Each history As CreditorClaimHistoryRow In paid
            If Not history.Issum_paidNull() Then rest -= history.sum_paid
            If history.hist_id = historyId Then Return rest
        Next
        Return rest
    End Function

#End Region

#Region "Pledges"

    ''' <summary>
    ''' The share of the claim a pledge secures (pawn_sum / claim_sum) as _percent: the claim with
    ''' this id that is its own first version, else a current version of it, else the first claim.
    ''' No share without claims or without a claimed sum.
    ''' </summary>
    Public Shared Sub CalcPawnPercent(ByVal pawn As CreditorClaimPawnRow, ByVal claimId As Guid, ByVal claims As IEnumerable(Of CreditorClaimRow))
        If Not claims.Any() Then
            pawn.Set_percentNull()
            Return
        End If
        Dim claim As CreditorClaimRow = claims.FirstOrDefault(Function(c) c.claim_id = claimId AndAlso Not c.Isroot_idNull() AndAlso c.root_id = claimId)
        If claim Is Nothing Then claim = claims.FirstOrDefault(Function(c) Not c.Isroot_idNull() AndAlso c.root_id = claimId AndAlso (c.Isis_archiveNull() OrElse Not c.is_archive))
        If claim Is Nothing Then claim = claims.First()
        SetPawnPercent(pawn, claim)
    End Sub

    ''' <summary>
    ''' The share of a co-creditors' group claim a pledge secures: against the group's claim entered
    ''' by the pledge's date (the first one of the group when none is).
    ''' </summary>
    Public Shared Sub CalcPawnPercentForCoCreditors(ByVal pawn As CreditorClaimPawnRow, ByVal groupId As Guid, ByVal claims As IEnumerable(Of CreditorClaimRow))
        Dim group As List(Of CreditorClaimRow) = claims.Where(Function(c) Not c.Isclaim_group_idNull() AndAlso c.claim_group_id = groupId).ToList()
        If group.Count > 0 AndAlso Not pawn.Isdate_inNull() AndAlso group.Any(Function(c) Not c.Isdate_inNull() AndAlso c.date_in <= pawn.date_in) Then
            group = group.Where(Function(c) Not c.Isdate_inNull() AndAlso c.date_in <= pawn.date_in).ToList()
        End If
        Dim claim As CreditorClaimRow = RegistryFacade.GetRootClaims(group).FirstOrDefault()
        If claim Is Nothing Then
            pawn.Set_percentNull()
        Else
            SetPawnPercent(pawn, claim)
        End If
    End Sub

    Private Shared Sub SetPawnPercent(ByVal pawn As CreditorClaimPawnRow, ByVal claim As CreditorClaimRow)
        If pawn.Ispawn_sumNull() OrElse claim.Isclaim_sumNull() OrElse claim.claim_sum = 0 Then
            pawn._percent = 0
        Else
            pawn._percent = pawn.pawn_sum / claim.claim_sum
        End If
    End Sub

#End Region

End Class
