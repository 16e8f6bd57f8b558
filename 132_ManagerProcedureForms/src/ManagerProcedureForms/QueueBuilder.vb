' Turns creditor claim rows into queue summary rows holding claim totals, confirmed payments and a
' percentage. BuildQueueItems clones each template item from RegistryFacade (the simple or the
' builder set) and sums the claims matching its queue. It keeps only items whose Include is 0,
' attaches per-part breakdowns through FillParts and CreatePartItem, and ends the list with a
' total row. FilterClaims is the one selection rule shared by queue and part sums. PrepareClaims
' is a separate public step that reduces raw rows to one countable row per claim and adjusts
' amounts before summing.
Imports OBVEVO.Data

Namespace ManagerProcedureForms
    Public Class QueueBuilder
        Private Shared Function GetQueueData(ByVal useBuilder As Boolean) As QueueItem()
            If useBuilder = False Then
                Return RegistryFacade.QueueDataSimple
            Else
                Return RegistryFacade.QueueDataBuilder
            End If
        End Function
        ''' <summary>
        ''' Parts is cleared first, so repeated calls don't duplicate parts, and queue numbers not
        ''' listed end up with an empty list. Queue 4 is broken down by its sub-queues 41 to 44,
        ''' with 43 and 44 split into four parts each; this matches FilterClaims treating 4 as the
        ''' union of 41 to 44.
        ''' </summary>
        Private Shared Sub FillParts(ByVal row As QueueItem, ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow))

            row.Parts.Clear()
            Select Case row.Number
                Case 1, 2
                    row.Parts.Add(CreatePartItem(claims, row.Number, 1))
                Case 3, 10 '  "заявления" разбиваем на 4 части
                    row.Parts.Add(CreatePartItem(claims, row.Number, 1))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 2))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 3))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 4))
                Case 4 'СЧЕТА
                    row.Parts.Add(CreatePartItem(claims, 41, 1))
                    row.Parts.Add(CreatePartItem(claims, 42, 1))
                    row.Parts.Add(CreatePartItem(claims, 43, 1))
                    row.Parts.Add(CreatePartItem(claims, 43, 2))
                    row.Parts.Add(CreatePartItem(claims, 43, 3))
                    row.Parts.Add(CreatePartItem(claims, 43, 4))
                    row.Parts.Add(CreatePartItem(claims, 44, 1))
                    row.Parts.Add(CreatePartItem(claims, 44, 2))
                    row.Parts.Add(CreatePartItem(claims, 44, 3))
                    row.Parts.Add(CreatePartItem(claims, 44, 4))
                Case 50
                    row.Parts.Add(CreatePartItem(claims, row.Number, 1))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 2))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 3))
                    row.Parts.Add(CreatePartItem(claims, row.Number, 4))
            End Select
        End Sub

        ''' <summary>
        ''' Sums claim_sum and _confirmed_sum_paid over the claims of one queue and part, giving 0
        ''' for both when nothing matches. For sub-queues 41 to 44, the part number shown comes from
        ''' RegistryFacade.SetPartOutOfRegistry, but filtering still uses the raw part. For example,
        ''' queue 43 part 2 selects rows with _queue 43 and _part 2.
        ''' </summary>
        Private Shared Function CreatePartItem(ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow),
                                   queue As Byte, part As Byte) As PartItem
            Dim partNumber As Byte = part
            If queue >= 41 AndAlso queue <= 44 Then
                partNumber = RegistryFacade.SetPartOutOfRegistry(queue, part)
            End If

            Dim part_item = New PartItem(partNumber)
            Dim row = FilterClaims(claims, queue, part)
            part_item.Sum = Convert.ToDouble(Aggregate cred In row Into Sum(cred.claim_sum))
            part_item.Cancel = Convert.ToDouble(Aggregate cred In row Into Sum(cred._confirmed_sum_paid))
            part_item.CalculatePercent()
            Return part_item
        End Function

        ''' <summary>
        ''' Ungrouped claims are kept as they are, and each claim_group_id contributes only its
        ''' first row. For example, two rows in group 7 plus one ungrouped row give two rows. The
        ''' survivors are then narrowed to root claims (root_id equals claim_id) that are included,
        ''' not archived and have no exclusion date.
        ''' </summary>
        Public Shared Function PrepareClaims(ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
            Dim ungrouped = claims.Where(Function(claim) claim.Isclaim_group_idNull())
            Dim result = ungrouped.ToList()
            result.AddRange(From cred In claims
                            Where Not cred.Isclaim_group_idNull()
                            Group By cred.claim_group_id
                            Into grouped = Group
                            Select grouped.FirstOrDefault)
            result = result.Where(Function(p) p.root_id = p.claim_id AndAlso p.include AndAlso Not p.is_archive AndAlso p.Isexclude_dateNull()).ToList()
            ' For status 1 the claimed amount is replaced by the paid amount. This writes into the
            ' DataRow itself, so the source table changes too.
            For Each crd In result.Where(Function(p) Not p.IsstatusNull() AndAlso p.status = 1)
                crd.claim_sum = crd._sum_paid
            Next
            Return result


        End Function

        ''' <summary>
        ''' Queue 4 works as an aggregate of sub-queues 41 to 44 and ignores part. A part of 0 means
        ''' the whole queue.
        ''' </summary>
        Private Shared Function FilterClaims(claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow), ByVal queue As Byte, Optional ByVal part As Byte = 0) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)

            Dim row As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
            If queue = 4 Then
                row = (From aa In claims Where aa._queue = 41 OrElse aa._queue = 42 OrElse aa._queue = 43 OrElse aa._queue = 44)
            ElseIf part = 0 Then
                row = (From aa In claims Where aa._queue = queue)
            Else
                row = (From aa In claims Where aa._queue = queue AndAlso aa._part = part)
            End If


            Return row
        End Function

#Region "копипаста GetSpouseEditorQueueTotalItem"

        Public Shared Function BuildQueueItems(ByVal useBuilder As Boolean, ByVal claims As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)) As IEnumerable(Of QueueItem)
            Dim Sum_q1 As Double = 0, SumCanel_q1 As Double = 0
            Dim queueDB As QueueItem()
            Dim result As List(Of QueueItem) = New List(Of QueueItem)()

            queueDB = GetQueueData(useBuilder)
            For Each q1 In queueDB
                Dim queueDBclone = q1.Clone()
                ' Include is passed as the part filter. Because only items with Include 0 are
                ' kept, each kept item is summed over all parts of its queue.
                Dim row = FilterClaims(claims, queueDBclone.Number, queueDBclone.Include)
                queueDBclone.Sum = Convert.ToDouble(Aggregate cred In row Into Sum(cred.claim_sum))
                queueDBclone.Cancel = Convert.ToDouble(Aggregate cred In row Into Sum(cred._confirmed_sum_paid))
                queueDBclone.CalculatePercent()

                If queueDBclone.Include = 0 Then
                    Sum_q1 += queueDBclone.Sum
                    SumCanel_q1 += queueDBclone.Cancel
                    FillParts(queueDBclone, claims)
                    result.Add(queueDBclone)
                End If
            Next
            result.Add(QueueItem.CreateTotalItem("Всего:", Sum_q1, SumCanel_q1))
            Return result
        End Function

#End Region

    End Class

End Namespace
