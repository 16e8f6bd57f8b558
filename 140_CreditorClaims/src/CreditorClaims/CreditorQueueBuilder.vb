' Turns creditor claim rows into queue summary items. For each queue template it filters the
' claims by queue number, sums the claimed and confirmed-paid amounts, and computes the percent.
' Templates with Include 0 are split into part items and kept. A closing total row follows them.
' PrepareClaims is a separate public step that reduces raw rows to one counted row per claim and
' group.
Imports OBVEVO.Data

Namespace CreditorClaims
Public Class CreditorQueueBuilder
    ''' <summary>
    ''' The flag picks which RegistryFacade template array BuildQueueItems walks, and so which
    ''' queues appear and in what order.
    ''' </summary>
    Private Shared Function GetQueueTemplates(useBuilder As Boolean) As QueueItem()
        If useBuilder Then Return RegistryFacade.QueueDataBuilder
        Return RegistryFacade.QueueDataSimple
    End Function

    Private Shared Sub FillQueueParts(queue As QueueItem, claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow))
        ' The list is cleared first so it holds only the parts added below; a queue number with no
        ' Case branch ends with no parts.
        queue.Parts.Clear()

        Select Case queue.Number
            Case 1, 2
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 1))
            Case 3, 10
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 1))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 2))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 3))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 4))
            Case 4
                ' Queue 4 is built from sub-queues 41 to 44. Sub-queues 41 and 42 give one part
                ' each, and 43 and 44 give four each, ten parts in all.
                queue.Parts.Add(BuildPartItem(claims, 41, 1))
                queue.Parts.Add(BuildPartItem(claims, 42, 1))
                queue.Parts.Add(BuildPartItem(claims, 43, 1))
                queue.Parts.Add(BuildPartItem(claims, 43, 2))
                queue.Parts.Add(BuildPartItem(claims, 43, 3))
                queue.Parts.Add(BuildPartItem(claims, 43, 4))
                queue.Parts.Add(BuildPartItem(claims, 44, 1))
                queue.Parts.Add(BuildPartItem(claims, 44, 2))
                queue.Parts.Add(BuildPartItem(claims, 44, 3))
                queue.Parts.Add(BuildPartItem(claims, 44, 4))
            Case 50
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 1))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 2))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 3))
                queue.Parts.Add(BuildPartItem(claims, queue.Number, 4))
        End Select
    End Sub


    Private Shared Function BuildPartItem(claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow), queueNumber As Byte,
                              partNumber As Byte) As PartItem
        Dim _part As Byte = partNumber
        'Если пакет из реестра,ставим признак того, что его часть была исключена в реестре
        If queueNumber >= 41 AndAlso queueNumber <= 44 Then
            _part = RegistryFacade.SetPartOutOfRegistry(queueNumber, partNumber)
        End If
        ' The item is labelled with _part, which may come from RegistryFacade, while the filter
        ' below still uses the original partNumber.
        Dim partItem = New PartItem(_part)
        'Отфильтровываем требования
        Dim partFiltered As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = FilterClaims(claims, queueNumber, partNumber)
        ' When no claims match, Sum returns 0, so the part shows zero sum and zero cancel.
        partItem.Sum = Convert.ToDouble(partFiltered.Sum(Function(creditorClaim) creditorClaim.claim_sum))
        partItem.Cancel = Convert.ToDouble(partFiltered.Sum(Function(creditorClaim) creditorClaim._confirmed_sum_paid))
        partItem.CalculatePercent()
        Return partItem
    End Function

    Public Shared Function PrepareClaims(claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
       ' Every ungrouped row is kept, then the first row in source order from each claim group is
       ' added, so a group counts once.
       Dim creditorClaimRows = claims.Where(Function(row) row.Isclaim_group_idNull()).ToList()
       creditorClaimRows.AddRange(claims.Where(Function(row) Not row.Isclaim_group_idNull()).GroupBy(Function(row) row.claim_group_id).Select(Function(group) group.FirstOrDefault()))
       ' This filter runs after the group reduction. A group whose first row fails it drops out,
       ' even if a later row of that group would pass.
       creditorClaimRows = creditorClaimRows.Where(Function(row) row.root_id = row.claim_id AndAlso row.include AndAlso Not row.is_archive AndAlso row.Isexclude_dateNull()).ToList()

        ' For status 1 the claimed sum is overwritten with _sum_paid in the data rows themselves,
        ' so every later sum over these rows sees the new value.
        For Each claim As CreditorRegistryDS.CreditorClaimRow In creditorClaimRows.Where(Function(row) Not row.IsstatusNull() AndAlso row.status = 1)
            claim.claim_sum = claim._sum_paid
        Next

        Return creditorClaimRows
    End Function
    
    ''' <summary>
    ''' Queue 4 matches rows in sub-queues 41 to 44 whatever their part. For any other queue,
    ''' partNumber 0 matches every part and any other value matches only that part.
    ''' </summary>
    Private Shared Function FilterClaims(claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow), queueNumber As Byte,
                                Optional partNumber As Byte = 0) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
        Dim result As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)

        If queueNumber = 4 Then
            result = claims.Where(Function(row) row._queue = 41 OrElse row._queue = 42 OrElse row._queue = 43 OrElse row._queue = 44)
        Else
            If partNumber = 0 Then
                result = claims.Where(Function(row) row._queue = queueNumber)
            Else
                result = claims.Where(Function(row) row._queue = queueNumber AndAlso row._part = partNumber)
            End If
        End If

        Return result
    End Function


    Public Shared Function BuildQueueItems(useBuilder As Boolean, claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)) As _
        IEnumerable(Of QueueItem)
        Dim TotalClaimSum, TotalConfirmSum As Double

        Dim queues = New List(Of QueueItem)

        For Each queueTemplate As QueueItem In GetQueueTemplates(useBuilder)
            Dim queueItem As QueueItem = queueTemplate.Clone
            ' Include is passed as the part filter. For the items kept below it is 0, so their
            ' sums cover every part of the queue.
            Dim queueDataFiltered As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow) = FilterClaims(claims, queueItem.Number, queueItem.Include)
            queueItem.Sum = Convert.ToDouble(queueDataFiltered.Sum(Function(creditorClaim) creditorClaim.claim_sum))
            queueItem.Cancel = Convert.ToDouble(queueDataFiltered.Sum(Function(creditorClaim) creditorClaim._confirmed_sum_paid))
            queueItem.CalculatePercent()

            ' Templates with a non-zero Include are still computed but then dropped, and their
            ' sums stay out of the totals.
            If (queueItem.Include = 0) Then
                TotalClaimSum += queueItem.Sum
                TotalConfirmSum += queueItem.Cancel
                FillQueueParts(queueItem, claims)
                queues.Add(queueItem)
            End If
        Next

        ' The total row is always appended last; when no queue was kept it carries zero sums.
        queues.Add(QueueItem.CreateTotalItem("Всего:", TotalClaimSum, TotalConfirmSum))

        Return queues
    End Function
End Class
End Namespace
