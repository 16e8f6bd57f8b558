Imports OBVEVO.Data.CreditorRegistryDSTableAdapters
Imports CreditorClaimHistoryRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow

Namespace BO

    ''' <summary>
    ''' The repayments of the claims (CreditorClaimHistory rows), recorded against the claim's first
    ''' version (claim_id is its root). An edit may keep the old version as an archived row: a new
    ''' id whose root is the repayment and whose next_id points at it; a current repayment is its own
    ''' root. outcome_id is the money transaction that paid it.
    ''' </summary>
    Public NotInheritable Class CreditorClaimHistoryBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As CreditorClaimHistoryTableAdapter
            Return New CreditorClaimHistoryTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Fill(ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter(transaction).FillBy(ds.CreditorClaimHistory, condition, values)
            Return ds
        End Function

        Private Const OfProcedure As String = "H.claim_id IN (SELECT C2.claim_id FROM CreditorClaim AS C2 LEFT JOIN CreditorRegistry AS R2 ON R2.registry_id = C2.registry_id WHERE C2.manproc_id = @p0 OR R2.manproc_id = @p1)"

#Region "Reading"

        Public Shared Sub GetById(ByVal historyId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "H.hist_id = @p0", historyId)
        End Sub

        ''' <summary>The repayments of a claim made by the date.</summary>
        Public Shared Sub GetListByClaimID(ByVal claimId As Guid, ByVal [date] As Date, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "H.claim_id = @p0 AND (H.date_paid IS NULL OR H.date_paid <= @p1) ORDER BY H.date_in, H.number_line", claimId, CreditorClaimBO.EndOfDay([date]))
        End Sub

        ''' <summary>The repayments of a claim (its versions in date order).</summary>
        Public Shared Sub GetListByQueue(ByVal claimId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "H.claim_id = @p0 ORDER BY H.date_in, H.number_line", claimId)
        End Sub

        ''' <summary>The claims of a queue with the part code as of the date, whose repayments a registry print lists.</summary>
        Public Shared Function GetListByQueue(ByVal args As RegistryTotalsArgs, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date, ByVal excludeArchive As Boolean) As IEnumerable(Of CreditorRegistryDS.CreditorClaimRow)
            Return RegistryFacade.GetCreditorClaimListByQueue(args, queue, part, [date], excludeArchive)
        End Function

        ''' <summary>The current repayments of a claim (its archived change records left out).</summary>
        Public Shared Function GetRootClaimHistoriesByClaimId(ByVal claimId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, Nothing, "H.claim_id = @p0 AND (H.root_id IS NULL OR H.root_id = H.hist_id) ORDER BY H.date_paid", claimId)
        End Function

        ''' <summary>The repayments of the claims of a group of co-creditors made by the date.</summary>
        Public Shared Sub GetListHistoryForGroupClaimsByGroupId(ByVal groupId As Guid, ByVal [date] As Date, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CC.claim_group_id = @p0 AND (H.date_paid IS NULL OR H.date_paid <= @p1) ORDER BY H.date_paid", groupId, CreditorClaimBO.EndOfDay([date]))
        End Sub

        ''' <summary>The repayments of all claims of groups of co-creditors made before the date.</summary>
        Public Shared Sub GetListHistoryForGroupClaims(ByVal [date] As Date, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CC.claim_group_id IS NOT NULL AND CC.claim_group_id <> CC.claim_id AND H.date_paid < @p0", [date])
        End Sub

        ''' <summary>The repayments of all claims of a procedure.</summary>
        Public Shared Sub GetList(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, OfProcedure & " ORDER BY H.date_in, H.number_line", manProcId, manProcId)
        End Sub

        Public Shared Sub GetListByManprocId(ByVal ds As CreditorRegistryDS, ByVal manProcId As Guid)
            GetList(manProcId, ds)
        End Sub

        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As CreditorRegistryDS
            Dim ds As New CreditorRegistryDS()
            Adapter(Nothing, connection).FillBy(ds.CreditorClaimHistory, OfProcedure & " ORDER BY H.date_in, H.number_line", manProcId, manProcId)
            Return ds
        End Function

        ''' <summary>The repayments of the current claims (queues 11-15) of a procedure.</summary>
        Public Shared Sub GetListCurrent(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "H.claim_id IN (SELECT C2.claim_id FROM CreditorClaim AS C2 INNER JOIN CreditorRegistry AS R2 ON R2.registry_id = C2.registry_id WHERE R2.manproc_id = @p0 AND R2.queue >= 11 AND R2.queue <= 15) ORDER BY H.date_paid", manProcId)
        End Sub

        ''' <summary>The repayments a money transaction made.</summary>
        Public Shared Sub GetByOutcomeId(ByVal outcomeId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, Nothing, "H.outcome_id = @p0", outcomeId)
        End Sub

        ''' <summary>Whether the money transaction that paid each repayment was confirmed (_outcome_is_confirmed; no transaction: confirmed).</summary>
        Public Shared Sub FillOutcomeIsConfirmed(ByVal ds As CreditorRegistryDS)
            For Each row As CreditorClaimHistoryRow In ds.CreditorClaimHistory
                If row.RowState = DataRowState.Deleted Then Continue For
                If row.Isoutcome_idNull() Then
                    row._outcome_is_confirmed = True
                Else
                    Dim value As Object = New BOQuery().Value("SELECT outcome_is_confirmed FROM AccountTransaction WHERE transaction_id = @p0", row.outcome_id)
                    row._outcome_is_confirmed = value Is Nothing OrElse CBool(value)
                End If
            Next
            ds.CreditorClaimHistory.AcceptChanges()
        End Sub

        ''' <summary>True when a repayment of the procedure's claims was paid by a money transaction not yet confirmed.</summary>
        Public Shared Function HasAnyNotConfirmedClaimHistory(ByVal manProcId As Guid) As Boolean
            Dim text As String = "SELECT COUNT(*) FROM CreditorClaimHistory AS H INNER JOIN AccountTransaction AS AT ON AT.transaction_id = H.outcome_id " &
                "WHERE " & OfProcedure & " AND (AT.outcome_is_confirmed IS NULL OR AT.outcome_is_confirmed = @p2)"
            Return Convert.ToInt32(New BOQuery().Value(text, manProcId, manProcId, False)) > 0
        End Function

        ''' <summary>True when a claim of the queue (and part) was repaid after the date.</summary>
        Public Shared Function HasHistoryAfterDateByQueue(ByVal manProcId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal [date] As Date) As Boolean
            Dim text As String = "SELECT COUNT(*) FROM (CreditorClaimHistory AS H INNER JOIN CreditorClaim AS CC ON CC.claim_id = H.claim_id) INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id " &
                "WHERE CR.manproc_id = @p0 AND CR.queue = @p1" & If(part = 0, "", " AND CR.part = @p3") & " AND H.date_paid > @p2"
            Return Convert.ToInt32(New BOQuery().Value(text, manProcId, queue, CreditorClaimBO.EndOfDay([date]), part)) > 0
        End Function

        ''' <summary>
        ''' A claim for the transfer of premises (a participant of a construction) may have one
        ''' repayment only; any other claim may have more.
        ''' </summary>
        Public Shared Function IsValidCreateHistory(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Boolean
            Dim claim As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.GetById(claimId, Nothing, transaction)
            If claim Is Nothing OrElse claim.Isbuilding_premise_infoNull() OrElse claim.building_premise_info = String.Empty Then Return True
            Dim ds As New CreditorRegistryDS()
            GetListByQueue(If(claim.Isroot_idNull(), claimId, claim.root_id), ds, transaction)
            Return ds.CreditorClaimHistory.Count = 0
        End Function

#End Region

#Region "Sums and numbers"

        ''' <summary>
        ''' What was repaid on a claim by the date: the current repayments recorded against its first
        ''' version (rootId); only the confirmed ones unless withNotConfirmed.
        ''' </summary>
        Public Shared Function GetSumPaid(ByVal claimId As Guid, ByVal [date] As Date, ByVal rootId As Guid, Optional ByVal withNotConfirmed As Boolean = True) As Decimal
            Dim ds As New CreditorRegistryDS()
            Fill(ds, Nothing, "H.claim_id IN (@p0, @p1) AND (H.date_paid IS NULL OR H.date_paid <= @p2)", claimId, If(rootId = Guid.Empty, claimId, rootId), CreditorClaimBO.EndOfDay([date]))
            Return RegistryFacade.GetRootHistories(ds.CreditorClaimHistory).
                Where(Function(h) Not h.Issum_paidNull() AndAlso (withNotConfirmed OrElse h.Is_outcome_is_confirmedNull() OrElse h._outcome_is_confirmed)).
                Sum(Function(h) h.sum_paid)
        End Function

        ''' <summary>What was repaid by the date on the claims of a queue in the registry at the date.</summary>
        Public Shared Function GetTotalSumPaidByDateAndPartIncluded(ByVal manProcId As Guid, ByVal queue As Byte, ByVal [date] As Date) As Decimal
            Dim claims As New CreditorRegistryDS()
            CreditorClaimBO.GetListByDate(manProcId, queue, [date], 0, 0, claims)
            Return claims.CreditorClaim.Sum(Function(c) GetSumPaid(c.claim_id, [date], If(c.Isroot_idNull(), c.claim_id, c.root_id), True))
        End Function

        ''' <summary>What was repaid by the date on a creditor's claims in a queue (and part) of the registry.</summary>
        Public Shared Function GetTotalPaidSumByCreditorID(ByVal manProcId As Guid, ByVal contactId As Guid, ByVal queue As Byte, ByVal [date] As Date, ByVal part As Byte, ByVal claimType As Byte) As Decimal
            Dim claims As New CreditorRegistryDS()
            CreditorClaimBO.GetListByDate(manProcId, queue, [date], part, claimType, claims)
            Return claims.CreditorClaim.Where(Function(c) Not c.Is_contact_idNull() AndAlso c._contact_id = contactId).
                Sum(Function(c) GetSumPaid(c.claim_id, [date], If(c.Isroot_idNull(), c.claim_id, c.root_id), True))
        End Function

        ''' <summary>
        ''' The next line number of the repayments in the part of the registry the claim is in,
        ''' after those entered by the date.
        ''' </summary>
        Public Shared Function GetNextNumberLineAndExclude(ByVal [date] As Date, ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim text As String = "SELECT MAX(H.number_line) FROM (CreditorClaimHistory AS H INNER JOIN CreditorClaim AS CC ON CC.claim_id = H.claim_id) " &
                "INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id " &
                "WHERE (H.date_in IS NULL OR H.date_in <= @p0) AND EXISTS (SELECT 1 FROM CreditorClaim AS C2 INNER JOIN CreditorRegistry AS R2 ON R2.registry_id = C2.registry_id " &
                "WHERE C2.claim_id = @p1 AND R2.manproc_id = CR.manproc_id AND R2.queue = CR.queue AND COALESCE(R2.part, 0) = COALESCE(CR.part, 0))"
            Dim value As Object = New BOQuery(transaction).Value(text, CreditorClaimBO.EndOfDay([date]), claimId)
            Return If(value Is Nothing, 0L, Convert.ToInt64(value)) + 1
        End Function

        ''' <summary>The date the previous version of the repayment was entered (Date.MinValue without one); with createArchive the repayment itself becomes the previous one.</summary>
        Public Shared Function GetPrevDate(ByVal row As CreditorClaimHistoryRow, ByVal createArchive As Boolean) As Date
            If createArchive AndAlso Not row.Isdate_inNull() Then Return row.date_in
            Dim ds As CreditorRegistryDS = Fill(Nothing, Nothing, "H.root_id = @p0 AND H.hist_id <> @p1", If(row.Isroot_idNull(), row.hist_id, row.root_id), row.hist_id)
            Dim dates As IEnumerable(Of Date) = ds.CreditorClaimHistory.Where(Function(h) Not h.Isdate_inNull()).Select(Function(h) h.date_in)
            Return If(dates.Any(), dates.Max(), Date.MinValue)
        End Function

        ''' <summary>The date the next repayment of the claim was entered (Date.MaxValue without one).</summary>
        Public Shared Function GetNextDate(ByVal row As CreditorClaimHistoryRow) As Date
            If row.Isclaim_idNull() OrElse row.Isdate_inNull() Then Return Date.MaxValue
            Dim ds As CreditorRegistryDS = Fill(Nothing, Nothing, "H.claim_id = @p0 AND H.hist_id <> @p1 AND H.date_in > @p2 AND (H.root_id IS NULL OR H.root_id = H.hist_id)", row.claim_id, row.hist_id, row.date_in)
            Dim dates As IEnumerable(Of Date) = ds.CreditorClaimHistory.Where(Function(h) Not h.Isdate_inNull()).Select(Function(h) h.date_in)
            Return If(dates.Any(), dates.Min(), Date.MaxValue)
        End Function

#End Region

#Region "Creating, saving, deleting"

        ''' <summary>A new repayment of the data set (not yet added): a new id that is its own root, entered now.</summary>
        Public Shared Function NewCreditorClaimHistoryRow(ByVal ds As CreditorRegistryDS) As CreditorClaimHistoryRow
            Dim row As CreditorClaimHistoryRow = ds.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            row.hist_id = Guid.NewGuid()
            row.root_id = row.hist_id
            row.date_in = Date.Now.Date
            Return row
        End Function

        ''' <summary>Saves the new repayments of the data set (numbered when they have no line number) and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim first As Guid = Guid.Empty
            For Each row As CreditorClaimHistoryRow In ds.CreditorClaimHistory
                If row.RowState <> DataRowState.Added Then Continue For
                If row.Isroot_idNull() Then row.root_id = row.hist_id
                If row.Isnumber_lineNull() AndAlso Not row.Isclaim_idNull() Then
                    row.number_line = CInt(GetNextNumberLineAndExclude(If(row.Isdate_inNull(), Date.Now, row.date_in), row.claim_id, transaction))
                End If
                If first = Guid.Empty Then first = row.hist_id
            Next
            Adapter(transaction).Update(ds.CreditorClaimHistory)
            Return first
        End Function

        ''' <summary>Writes every change of the repayments of the data set.</summary>
        Public Shared Sub UpdateAll(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.CreditorClaimHistory)
        End Sub

        Public Shared Sub Update(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            UpdateAll(ds, transaction)
        End Sub

        ''' <summary>
        ''' Saves an edited repayment; with createArchive the version before the edit stays as an
        ''' archived change record (a new id, its root the repayment, its next_id the repayment).
        ''' </summary>
        Public Shared Sub Update(ByVal row As CreditorClaimHistoryRow, ByVal originalRow As CreditorClaimHistoryRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS)
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               If createArchive Then
                                                   Dim archive As New CreditorRegistryDS()
                                                   Dim archived As CreditorClaimHistoryRow = archive.CreditorClaimHistory.NewCreditorClaimHistoryRow()
                                                   Dim version As DataRowVersion = If(originalRow.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
                                                   For Each column As DataColumn In archive.CreditorClaimHistory.Columns
                                                       If originalRow.Table.Columns.Contains(column.ColumnName) Then archived(column) = originalRow(column.ColumnName, version)
                                                   Next
                                                   archived.hist_id = Guid.NewGuid()
                                                   archived.root_id = row.hist_id
                                                   archived.next_id = row.hist_id
                                                   archive.CreditorClaimHistory.AddCreditorClaimHistoryRow(archived)
                                                   Adapter(tr).Update(archive.CreditorClaimHistory)
                                               End If
                                               Adapter(tr).Update(ds.CreditorClaimHistory)
                                           End Sub)
        End Sub

        ''' <summary>Writes the money transactions that paid the repayments of the data set (outcome_id).</summary>
        Public Shared Sub UpdateOutcomeIdInHistoryDS(ByVal ds As CreditorRegistryDS)
            Dim query As New BOQuery()
            For Each row As CreditorClaimHistoryRow In ds.CreditorClaimHistory
                If row.RowState = DataRowState.Deleted Then Continue For
                query.Run("UPDATE CreditorClaimHistory SET outcome_id = @p0 WHERE hist_id = @p1", If(row.Isoutcome_idNull(), Nothing, CObj(row.outcome_id)), row.hist_id)
            Next
            ds.CreditorClaimHistory.AcceptChanges()
        End Sub

        Public Shared Sub UpdateOutcomeIdByHistId(ByVal outcomeId As Guid, ByVal historyId As Guid)
            Call New BOQuery().Run("UPDATE CreditorClaimHistory SET outcome_id = @p0 WHERE hist_id = @p1", outcomeId, historyId)
        End Sub

        ''' <summary>The repayments a money transaction made take its payment date.</summary>
        Public Shared Sub UpdateHistoryDateByOutcomeInfo(ByVal outcomeId As Guid, ByVal paymentDate As Date, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaimHistory SET date_paid = @p0 WHERE outcome_id = @p1", paymentDate, outcomeId)
        End Sub

        ''' <summary>The repayments a money transaction made are no longer linked to it.</summary>
        Public Shared Sub ClearOutcomeId(ByVal outcomeId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("UPDATE CreditorClaimHistory SET outcome_id = NULL WHERE outcome_id = @p0", outcomeId)
        End Sub

        ''' <summary>Deletes a repayment with its archived change records.</summary>
        Public Shared Sub Delete(ByVal historyId As Guid)
            Call New BOQuery().Run("DELETE FROM CreditorClaimHistory WHERE hist_id = @p0 OR root_id = @p1", historyId, historyId)
        End Sub

        Public Shared Sub DeleteByClaimID(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New BOQuery(transaction).Run("DELETE FROM CreditorClaimHistory WHERE claim_id = @p0", claimId)
        End Sub

#End Region

    End Class

End Namespace
