Imports OBVEVO.Data.BO
Imports CreditorClaimRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow
Imports CreditorRegistryRow = OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow
Imports CreditorClaimHistoryRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow
Imports CreditorClaimPawnRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow

''' <summary>
''' The creditors' registry as of a date: the queue table with its totals, and the creditors,
''' claims, repayments and pledges of one queue and part. Queue numbers: 1, 2, 3 (10 the third
''' queue of a developer, whose queue 3 is then the fourth), 41-44 counted out of the registry
''' (shown under 4), 50 before the liquidation quota. A claim is "of part p" as
''' CreditorClaimBO.ConvertClaimPart codes it.
''' </summary>
Public NotInheritable Class RegistryFacade

    Private Sub New()
    End Sub

    ''' <summary>The queue table of a bankrupt debtor (number, part, part left out of the sum, title).</summary>
    Public Shared ReadOnly QueueDataSimple As QueueItem() = {
        New QueueItem(1, 0, 0, "Первая очередь"),
        New QueueItem(2, 0, 0, "Вторая очередь"),
        New QueueItem(3, 0, 0, "Третья очередь"),
        New QueueItem(3, 1, 0, "Третья очередь (часть 1)"),
        New QueueItem(3, 2, 0, "Третья очередь (часть 2)"),
        New QueueItem(3, 3, 0, "Третья очередь (часть 3)"),
        New QueueItem(3, 4, 0, "Третья очередь (часть 4)"),
        New QueueItem(4, 0, 0, "Требования, учитываемые за реестром"),
        New QueueItem(50, 0, 0, "Требования очередности, предшествующей распределению ликвидационной квоты")}

    ''' <summary>The queue table of a developer: queue 10 is its third queue and queue 3 its fourth.</summary>
    Public Shared ReadOnly QueueDataBuilder As QueueItem() = {
        New QueueItem(1, 0, 0, "Первая очередь"),
        New QueueItem(2, 0, 0, "Вторая очередь"),
        New QueueItem(10, 0, 0, "Третья очередь"),
        New QueueItem(10, 1, 0, "Третья очередь (часть 1)"),
        New QueueItem(10, 2, 0, "Третья очередь (часть 2)"),
        New QueueItem(10, 3, 0, "Третья очередь (часть 3)"),
        New QueueItem(10, 4, 0, "Третья очередь (часть 4)"),
        New QueueItem(3, 0, 0, "Четвертая очередь"),
        New QueueItem(3, 1, 0, "Четвертая очередь (часть 1)"),
        New QueueItem(3, 2, 0, "Четвертая очередь (часть 2)"),
        New QueueItem(3, 3, 0, "Четвертая очередь (часть 3)"),
        New QueueItem(3, 4, 0, "Четвертая очередь (часть 4)"),
        New QueueItem(4, 0, 0, "Требования, учитываемые за реестром"),
        New QueueItem(50, 0, 0, "Требования очередности, предшествующей распределению ликвидационной квоты")}

#Region "Queue table"

    ''' <summary>
    ''' The queue table of the procedure as of the date: a line per queue and part with the claimed
    ''' and repaid sums (in thousands when asked), the subtotal after the last part of queue 3 and,
    ''' with RegistryOff, the queues out of the registry and the grand total. Queues 1 and 2 (with
    ''' their Advanced setting) and, with includeDetails, the parts of the third queue list their
    ''' creditors.
    ''' </summary>
    Public Shared Function GetQueueTable(ByVal args As RegistryTotalsArgs, ByVal [date] As Date, ByVal inThousands As Boolean, ByVal deptorId As Guid, Optional ByVal includeDetails As Boolean = False) As List(Of QueueItem)
        Dim total As Double = 0, totalPaid As Double = 0
        Dim divider As Integer = If(inThousands, 1000, 1)
        Dim result As New List(Of QueueItem)
        Dim calculator As New RegistryTotalsCalculator(args)
        For Each template As QueueItem In If(DeptorBO.IsBuilder(deptorId), QueueDataBuilder, QueueDataSimple)
            Dim item As QueueItem = template.Clone()
            item.Cancel = calculator.TotalSumPaidQueue(template.Number, [date], template.ExcludePart, template.Include, False) / divider
            item.Sum = CDbl(calculator.TotalSumClaimQueue(template.Number, [date], False, template.ExcludePart, template.Include)) / divider
            item.CalculatePercent()
            If template.Include = 0 Then
                total += item.Sum
                totalPaid += item.Cancel
            End If
            Dim outOfRegistry As Boolean = template.Number = 4 OrElse (template.Number >= 41 AndAlso template.Number <= 44) OrElse template.Number = 50
            If outOfRegistry AndAlso Not args.RegistryOff Then Continue For
            If (template.Number <> 3 OrElse args.AdvancedQueue3) AndAlso (template.Number <> 10 OrElse args.AdvancedQueue10) OrElse template.Include = 0 Then result.Add(item)
            If item.Include = 0 Then FillParts(calculator, item, [date])
            If (template.Number = 1 AndAlso args.AdvancedQueue1) OrElse (template.Number = 2 AndAlso args.AdvancedQueue2) OrElse
                (template.Number = 10 AndAlso args.AdvancedQueue10 AndAlso template.Include > 0 AndAlso includeDetails) OrElse
                (template.Number = 3 AndAlso args.AdvancedQueue3 AndAlso template.Include > 0 AndAlso includeDetails) Then
                item.Claims.AddRange(GetCreditorLines(args, [date], template.Number, template.Include, divider))
            End If
            If template.Number = 3 AndAlso template.Include = 4 Then result.Add(QueueItem.CreateTotalItem("Итого:", total, totalPaid))
        Next
        If args.RegistryOff Then result.Add(QueueItem.CreateTotalItem("Всего:", total, totalPaid))
        Return result
    End Function

    ''' <summary>The parts of a queue line; queue 4 takes its parts from the queues 41-44.</summary>
    Private Shared Sub FillParts(ByVal calculator As RegistryTotalsCalculator, ByVal item As QueueItem, ByVal [date] As Date)
        item.Parts.Clear()
        Dim pairs As New List(Of Byte())
        Select Case item.Number
            Case 1, 2
                pairs.Add({item.Number, 1})
            Case 3, 10, 50
                For part As Byte = 1 To 4
                    pairs.Add({item.Number, part})
                Next
            Case 4
                pairs.Add({41, 1})
                pairs.Add({42, 1})
                For part As Byte = 1 To 4
                    pairs.Add({43, part})
                Next
                For part As Byte = 1 To 4
                    pairs.Add({44, part})
                Next
        End Select
        For Each pair As Byte() In pairs
            Dim partItem As New PartItem(If(pair(0) >= 41 AndAlso pair(0) <= 44, SetPartOutOfRegistry(pair(0), pair(1)), pair(1)))
            partItem.Cancel = calculator.TotalSumPaid(pair(0), pair(1), [date], False)
            partItem.Sum = CDbl(calculator.TotalSumClaim(pair(0), pair(1), [date], False))
            partItem.CalculatePercent()
            item.Parts.Add(partItem)
        Next
    End Sub

    ''' <summary>
    ''' The number a part of the queues 41-44 has under queue 4: 41 → 11, 42 → 21, 43 → 30 + part,
    ''' 44 → 40 + part.
    ''' </summary>
    Public Shared Function SetPartOutOfRegistry(ByVal queue As Byte, ByVal part As Byte) As Byte
        Select Case queue
            Case 41
                Return 11
            Case 42
                Return 21
            Case 43
                Return CByte(30 + part)
            Case Else
                Return CByte(40 + part)
        End Select
    End Function

    ''' <summary>
    ''' A line per creditor of the queue and part still in the registry at the date: claimed sum and
    ''' what was repaid (a group of co-creditors is one line named after all of them).
    ''' </summary>
    Private Shared Function GetCreditorLines(ByVal args As RegistryTotalsArgs, ByVal [date] As Date, ByVal queue As Byte, ByVal part As Byte, ByVal divider As Integer) As List(Of ClaimItem)
        Dim result As New List(Of ClaimItem)
        Dim claimPart As Integer = If(part = 0, 0, CreditorClaimBO.ConvertClaimPart(queue, part))
        Dim claims As List(Of CreditorClaimRow) = GetRootClaims(GetCreditorClaimListByQueue(args, queue, CByte(claimPart), [date])).ToList()
        Dim allClaims As IList(Of CreditorClaimRow) = GetCreditorClaimListByQueue(args, queue, CByte(claimPart), Date.MaxValue)
        Dim creditors As List(Of CreditorRegistryRow) = GetRootCreditors(GetCreditorRegistryListByQueue(args, queue, part, [date])).ToList()
        Dim histories As List(Of CreditorClaimHistoryRow) = GetRootHistories(GetCreditorClaimHistoryListByQueue(args, queue, CByte(claimPart), False, [date], False)).ToList()
        Dim groups As New List(Of Guid)
        For Each claim As CreditorClaimRow In claims
            If Not claim.Isexclude_dateNull() AndAlso claim.exclude_date <= [date] Then Continue For
            If claim.claim_id <> claim.root_id Then
                Dim root As CreditorClaimRow = allClaims.FirstOrDefault(Function(c) c.claim_id = claim.root_id)
                If root IsNot Nothing AndAlso Not root.Isexclude_dateNull() AndAlso root.exclude_date <= [date] Then Continue For
            End If
            Dim creditor As CreditorRegistryRow = creditors.FirstOrDefault(Function(r) r.registry_id = claim.registry_id)
            Dim name As String = If(claim.Is_nameNull(), String.Empty, claim._name)
            If creditor IsNot Nothing AndAlso Not creditor.IsnameNull() AndAlso creditor.name <> String.Empty Then name = creditor.name
            Dim paid As IEnumerable(Of CreditorClaimHistoryRow)
            Dim line As ClaimItem
            If Not claim.Isclaim_group_idNull() Then
                If groups.Contains(claim.claim_group_id) Then Continue For
                groups.Add(claim.claim_group_id)
                line = New ClaimItem(String.Join(", ", claims.Where(Function(c) Not c.Isclaim_group_idNull() AndAlso c.claim_group_id = claim.claim_group_id AndAlso Not c.Is_nameNull()).Select(Function(c) c._name)))
                Dim groupDs As New CreditorRegistryDS()
                CreditorClaimHistoryBO.GetListHistoryForGroupClaimsByGroupId(claim.claim_group_id, Date.MaxValue, groupDs)
                paid = groupDs.CreditorClaimHistory.Where(Function(h) Not h.Issum_paidNull())
            Else
                line = New ClaimItem(name, If(claim.Is_innNull(), String.Empty, claim._inn))
                paid = histories.Where(Function(h) h.claim_id = claim.root_id AndAlso Not h.Issum_paidNull() AndAlso Not h.Isroot_idNull() AndAlso h.hist_id = h.root_id)
            End If
            line.Date_pawn.AddRange(paid.Where(Function(h) Not h.Isdate_paidNull()).Select(Function(h) h.date_paid))
            If Not claim.IsstatusNull() Then line.Status = CType(claim.status, BaseRegistryTotalItem.StatusType)
            line.SetSums(CDbl(claim.claim_sum) / divider, CDbl(paid.Sum(Function(h) h.sum_paid)) / divider)
            result.Add(line)
        Next
        Return result
    End Function

#End Region

#Region "Lists of a queue"

    ''' <summary>
    ''' The creditors (registry entries) of the queue and part (0: all parts) entered by the date,
    ''' in their line order. A link to an entry that is not in the list is dropped.
    ''' </summary>
    Public Shared Function GetCreditorRegistryListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date) As IList(Of CreditorRegistryRow)
        Dim ds As New CreditorRegistryDS()
        CreditorRegistryBO.GetList(args.ManProcId, queue, part, ds, False, Nothing, Nothing, [date])
        Return ds.CreditorRegistry.OrderBy(Function(r) If(r.Isnumber_lineNull(), 0, r.number_line)).ToList()
    End Function

    ''' <summary>
    ''' The claims of the queue with the part code (CreditorClaimBO.ConvertClaimPart; 0 for all)
    ''' entered into the registry by the date, with all their versions, by creditor and line.
    ''' excludeArchive leaves the archived versions out.
    ''' </summary>
    Public Shared Function GetCreditorClaimListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, Optional ByVal excludeArchive As Boolean = False) As IList(Of CreditorClaimRow)
        Dim ds As New CreditorRegistryDS()
        CreditorClaimBO.GetListByQueue(args.ManProcId, queue, part, [date], ds, excludeArchive)
        Dim list As List(Of CreditorClaimRow) = ds.CreditorClaim.OrderBy(Function(c) If(c.Is_creditor_noNull(), String.Empty, c._creditor_no)).ThenBy(Function(c) If(c.Isnumber_lineNull(), 0, c.number_line)).ToList()
        For Each claim As CreditorClaimRow In list
            If Not claim.Isnext_idNull() Then
                Dim nextId As Guid = claim.next_id
                If Not list.Exists(Function(c) c.claim_id = nextId) Then claim.Setnext_idNull()
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' The repayments of the claims of the queue and part code as of the date: for each claim entered
    ''' by the date its repayments made and entered by then, with the creditor's contact, number and
    ''' line, the running rest, and (withLabels) the reference to the main claim's creditor. A claim
    ''' excluded by the date without repayments gets a line dated at its exclusion. The lines are
    ''' numbered at the end.
    ''' </summary>
    Public Shared Function GetCreditorClaimHistoryListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal withLabels As Boolean, ByVal [date] As Date, Optional ByVal computeTotals As Boolean = True, Optional ByVal transaction As IDbTransaction = Nothing) As List(Of CreditorClaimHistoryRow)
        Dim result As New List(Of CreditorClaimHistoryRow)
        Dim allClaims As List(Of CreditorClaimRow) = GetCreditorClaimListByQueue(args, queue, part, Date.MaxValue).ToList()
        Dim claims As List(Of CreditorClaimRow) = GetRootClaims(allClaims.Where(Function(c) Not c.Isdate_inNull() AndAlso c.date_in <= [date])).ToList()
        If claims.Count = 0 Then Return result
        Dim all As New CreditorRegistryDS()
        CreditorClaimHistoryBO.GetList(args.ManProcId, all, transaction)
        Dim isBuilder As Boolean = DeptorBO.IsBuilder(args.DeptorId, transaction)
        Dim calculator As RegistryTotalsCalculator = If(computeTotals, New RegistryTotalsCalculator(args), Nothing)
        For Each claim As CreditorClaimRow In claims
            Dim rootId As Guid = claim.root_id
            Dim own As List(Of CreditorClaimHistoryRow) = all.CreditorClaimHistory.Where(Function(h) h.claim_id = rootId AndAlso
                (h.Isdate_paidNull() OrElse h.date_paid <= [date]) AndAlso (h.Isdate_inNull() OrElse h.date_in <= [date])).ToList()
            Dim label As String = String.Empty
            If computeTotals AndAlso withLabels AndAlso Not claim.Isclaim_ref_idNull() Then label = GetCreditorRef(claim.claim_ref_id, isBuilder, Not claim.Isclaim_group_idNull())
            Dim i As Integer = 0
            For Each history As CreditorClaimHistoryRow In own
                If Not history.Isnext_idNull() Then
                    Dim nextId As Guid = history.next_id
                    If Not own.Exists(Function(h) h.hist_id = nextId) Then history.Setnext_idNull()
                End If
                FillFromClaim(history, claim, label)
                If calculator IsNot Nothing AndAlso Not history.Isroot_idNull() AndAlso history.hist_id = history.root_id Then
                    history.percent = calculator.CalcHistoryPercent(history, queue, CreditorClaimBO.RevertClaimPart(queue, part))
                End If
                If i = own.Count - 1 Then FillExcludeData(history, all, [date], claim.root_id, allClaims)
                result.Add(history)
                i += 1
            Next
            Dim claimHistories As List(Of CreditorClaimHistoryRow) = result.Where(Function(h) h.claim_id = rootId).ToList()
            Dim versions As IEnumerable(Of CreditorClaimRow) = allClaims.Where(Function(c) c.root_id = rootId)
            For Each history As CreditorClaimHistoryRow In GetRootHistories(claimHistories).Where(Function(h) Not h.Isdate_inNull()).OrderBy(Function(h) h.date_in)
                history.sum_rest = RegistryTotalsCalculator.GetRestSumByHistoryId(claimHistories, versions, history.date_in,
                    If(history.Isdate_paidNull(), [date], history.date_paid), history.hist_id, queue >= 11 AndAlso queue <= 15)
            Next
            If i = 0 Then
                Dim excluded As CreditorClaimHistoryRow = Nothing
                If FillExcludeData(excluded, all, [date], claim.root_id, allClaims) Then
                    excluded.hist_id = Guid.Empty
                    excluded.claim_id = claim.root_id
                    excluded.date_in = excluded._exclude_date
                    excluded.date_paid = excluded._exclude_date
                    FillFromClaim(excluded, claim, label)
                    result.Add(excluded)
                End If
            End If
        Next
        SetNumberLineForExcludedRows(result)
        Return result
    End Function

    Private Shared Sub FillFromClaim(ByVal history As CreditorClaimHistoryRow, ByVal claim As CreditorClaimRow, ByVal label As String)
        If Not claim.Is_contact_idNull() Then history._contact_id = claim._contact_id
        If Not claim.Is_creditor_noNull() Then history._creditor_no = claim._creditor_no
        If Not claim.Isclaim_noNull() Then history._claim_no = claim.claim_no
        If Not claim.Is_queueNull() Then history._queue = claim._queue
        If Not claim.Is_partNull() Then history._part = claim._part
        If Not claim.Isclaim_group_idNull() Then history._claim_group_id = claim.claim_group_id
        If label <> String.Empty Then history._creditor_ref = label
    End Sub

    ''' <summary>
    ''' The pledges of the claims of a queue (3 or 10: secured part; 43/44/50: part 1 there) still in
    ''' the registry at the date, with the creditor's contact, number and the pledged share.
    ''' </summary>
    Public Shared Function GetCreditorClaimPawnListByQueue(ByVal args As RegistryTotalsArgs, ByVal [date] As Date, ByVal queue As Byte) As List(Of CreditorClaimPawnRow)
        Dim result As New List(Of CreditorClaimPawnRow)
        Dim claims As List(Of CreditorClaimRow) = GetCreditorClaimListByQueue(args, queue, CreditorClaimBO.ConvertClaimPart(queue, 1), [date]).ToList()
        Dim roots As List(Of CreditorClaimRow) = GetRootClaims(claims.Where(Function(c) c.Isexclude_dateNull() OrElse c.exclude_date > [date])).ToList()
        For Each claim As CreditorClaimRow In roots
            Dim ds As New CreditorRegistryDS()
            CreditorClaimPawnBO.GetListByClaimID(claim.root_id, ds, Nothing)
            For Each pawn As CreditorClaimPawnRow In ds.CreditorClaimPawn.Where(Function(p) p.Isdate_inNull() OrElse p.date_in <= [date])
                If Not claim.Is_contact_idNull() Then pawn._contact_id = claim._contact_id
                If Not claim.Is_creditor_noNull() Then pawn._creditor_no = claim._creditor_no
                If Not claim.Isclaim_noNull() Then pawn._claim_no = claim.claim_no
                If claim.Isclaim_group_idNull() Then
                    RegistryTotalsCalculator.CalcPawnPercent(pawn, claim.root_id, claims)
                Else
                    RegistryTotalsCalculator.CalcPawnPercentForCoCreditors(pawn, claim.claim_group_id, claims)
                End If
                result.Add(pawn)
            Next
        Next
        Return result
    End Function

#End Region

#Region "Current versions"

    ''' <summary>
    ''' The current versions of the claims: a version whose next version is in the list is left out,
    ''' and an archived version only stays as a member of a co-creditors' group that no later group
    ''' replaced.
    ''' </summary>
    Public Shared Function GetRootClaims(ByVal claims As IEnumerable(Of CreditorClaimRow)) As IEnumerable(Of CreditorClaimRow)
        Dim list As List(Of CreditorClaimRow) = claims.ToList()
        Dim ids As New HashSet(Of Guid)(list.Select(Function(c) c.claim_id))
        Dim replacedGroups As New HashSet(Of Guid)(list.Where(Function(c) Not c.Isprev_group_idNull()).Select(Function(c) c.prev_group_id))
        Return list.Where(Function(c) (c.Isnext_idNull() OrElse Not ids.Contains(c.next_id)) AndAlso
            (c.Isis_archiveNull() OrElse Not c.is_archive OrElse (Not c.Isclaim_group_idNull() AndAlso Not replacedGroups.Contains(c.claim_group_id)))).ToList()
    End Function

    ''' <summary>The current registry entries: an archived version whose entry is in the list is left out.</summary>
    Public Shared Function GetRootCreditors(ByVal creditors As IEnumerable(Of CreditorRegistryRow)) As IEnumerable(Of CreditorRegistryRow)
        Dim list As List(Of CreditorRegistryRow) = creditors.ToList()
        Dim ids As New HashSet(Of Guid)(list.Select(Function(r) r.registry_id))
        Return list.Where(Function(r) r.Isroot_idNull() OrElse r.root_id = r.registry_id OrElse Not ids.Contains(r.root_id)).ToList()
    End Function

    ''' <summary>The current versions of the repayments: one whose next version is in the list is left out.</summary>
    Public Shared Function GetRootHistories(ByVal histories As IEnumerable(Of CreditorClaimHistoryRow)) As List(Of CreditorClaimHistoryRow)
        Dim list As List(Of CreditorClaimHistoryRow) = histories.ToList()
        Dim ids As New HashSet(Of Guid)(list.Select(Function(h) h.hist_id))
        Return list.Where(Function(h) h.Isnext_idNull() OrElse Not ids.Contains(h.next_id)).ToList()
    End Function

#End Region

#Region "Repayment lines"

    ''' <summary>
    ''' The reference a claim on interest shows to its main claim: the creditor numbers of the main
    ''' claim (of its whole group with isGroup) and the queue and part, e.g. "№ 5 (3.1)". Empty when
    ''' the main claim is not found.
    ''' </summary>
    Public Shared Function GetCreditorRef(ByVal claimId As Guid, ByVal isBuilder As Boolean, Optional ByVal isGroup As Boolean = False) As String
        Dim ds As CreditorRegistryDS
        If isGroup Then
            Dim main As CreditorClaimRow = CreditorClaimBO.GetById(claimId)
            ds = If(main Is Nothing OrElse main.Isclaim_group_idNull(), New CreditorRegistryDS(), CreditorClaimBO.GetByClaimGroupId(main.claim_group_id))
            If main IsNot Nothing AndAlso ds.CreditorClaim.Count = 0 Then ds = main.Table.DataSet
        Else
            ds = New CreditorRegistryDS()
            CreditorClaimBO.GetById(claimId, ds)
        End If
        Dim rows As List(Of CreditorClaimRow) = ds.CreditorClaim.Where(Function(c) c.Isis_archiveNull() OrElse Not c.is_archive).ToList()
        If rows.Count = 0 Then Return String.Empty
        Dim numbers As String = String.Join(", ", rows.Where(Function(c) Not c.Is_creditor_noNull()).Select(Function(c) c._creditor_no))
        Dim first As CreditorClaimRow = rows(0)
        Dim queue As Integer = If(first.Is_queueNull(), 0, first._queue)
        Dim part As Integer = If(first.Is_partNull(), 0, first._part)
        Dim position As String
        If queue = 10 Then
            position = "3." & part
        ElseIf queue = 3 AndAlso isBuilder Then
            position = "4." & part
        ElseIf queue = 50 Then
            position = part.ToString()
        Else
            position = queue & "." & part
        End If
        Return "№ " & numbers & " (" & position & ")"
    End Function

    ''' <summary>
    ''' Puts the exclusion of the claim (its date and reason) on the repayment line, when the claim
    ''' was excluded by the date; without a line one is made in the data set. False when the claim
    ''' was not excluded by then.
    ''' </summary>
    Public Shared Function FillExcludeData(ByRef history As CreditorClaimHistoryRow, ByVal ds As CreditorRegistryDS, ByVal [date] As Date, ByVal rootId As Guid, ByVal claims As List(Of CreditorClaimRow)) As Boolean
        Dim claim As CreditorClaimRow = claims.FirstOrDefault(Function(c) c.claim_id = rootId)
        If claim Is Nothing OrElse claim.Isexclude_dateNull() OrElse claim.exclude_date > [date] Then Return False
        If history Is Nothing Then history = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
        history._exclude_date = claim.exclude_date
        If Not claim.Isexclude_reasonNull() Then history._exclude_reason = claim.exclude_reason
        Return True
    End Function

    ''' <summary>
    ''' Numbers the lines that have none (exclusions), in date order, after the last numbered line of
    ''' the same or an earlier date.
    ''' </summary>
    Public Shared Sub SetNumberLineForExcludedRows(ByVal histories As IEnumerable(Of CreditorClaimHistoryRow))
        Dim list As List(Of CreditorClaimHistoryRow) = histories.ToList()
        For Each row As CreditorClaimHistoryRow In list.Where(Function(h) h.Isnumber_lineNull()).OrderBy(Function(h) If(h.Isdate_inNull(), Date.MinValue, h.date_in)).ToList()
            Dim rowDate As Date = If(row.Isdate_inNull(), Date.MinValue, row.date_in)
            Dim numbered As List(Of CreditorClaimHistoryRow) = list.Where(Function(h) Not h.Isnumber_lineNull() AndAlso h IsNot row).OrderBy(Function(h) h.number_line).ToList()
            Dim previous As CreditorClaimHistoryRow = numbered.LastOrDefault(Function(h) Not h.Isdate_inNull() AndAlso h.date_in <= rowDate)
            If previous Is Nothing Then
                row.number_line = 1
            Else
                Dim [next] As CreditorClaimHistoryRow = numbered.FirstOrDefault(Function(h) Not h.Isdate_inNull() AndAlso h.date_in > rowDate)
                row.number_line = If([next] IsNot Nothing AndAlso previous.number_line >= [next].number_line, previous.number_line, previous.number_line + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' What was repaid as of the date on the given claims of a queue part that are still in the
    ''' registry then (not excluded by the date): the sum of their current repayment records, read
    ''' for the part's code (CreditorClaimBO.ConvertClaimPart). The comment of each claim's last
    ''' repayment is put into comments.
    ''' </summary>
    Public Shared Function TotalSumImpactOfPledge(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, ByVal claims As IEnumerable(Of CreditorClaimRow), ByVal comments As List(Of ManagerProcedureLastComment)) As Double
        Dim claimPart As Byte = CreditorClaimBO.ConvertClaimPart(queue, part)
        Dim histories As List(Of CreditorClaimHistoryRow) = GetRootHistories(GetCreditorClaimHistoryListByQueue(args, queue, claimPart, False, [date], False))
        Dim roots As New HashSet(Of Guid)(GetRootClaims(claims).Where(Function(c) c.Isexclude_dateNull() OrElse c.exclude_date > [date]).Select(Function(c) c.root_id))
        Dim total As Decimal = 0
        For Each history As CreditorClaimHistoryRow In histories.Where(Function(h) roots.Contains(h.claim_id) AndAlso Not h.Issum_paidNull())
            total += history.sum_paid
            If comments IsNot Nothing AndAlso Not history.IscommentNull() AndAlso history.comment <> String.Empty AndAlso history.Isnext_idNull() Then
                comments.RemoveAll(Function(c) c.ClaimId = history.claim_id)
                comments.Add(New ManagerProcedureLastComment With {.ClaimId = history.claim_id, .HistoryId = history.hist_id, .Comment = history.comment})
            End If
        Next
        Return CDbl(total)
    End Function

#End Region

End Class
