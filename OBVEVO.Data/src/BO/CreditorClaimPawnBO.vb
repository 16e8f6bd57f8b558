Imports OBVEVO.Data.CreditorRegistryDSTableAdapters
Imports CreditorClaimPawnRow = OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow

Namespace BO

    ''' <summary>
    ''' The pledges securing claims (CreditorClaimPawn rows): the contract and the sum secured. An edit
    ''' may keep the old version as an archived row (a new id whose root is the pledge); a current
    ''' pledge is its own root.
    ''' </summary>
    Public NotInheritable Class CreditorClaimPawnBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As CreditorClaimPawnTableAdapter
            Return New CreditorClaimPawnTableAdapter() With {.Transaction = transaction}
        End Function

        Private Shared Function Fill(ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Adapter(transaction).FillBy(ds.CreditorClaimPawn, condition, values)
            Return ds
        End Function

        Private Const Current As String = "(CP.root_id IS NULL OR CP.root_id = CP.pawn_id)"

        Public Shared Sub GetById(ByVal pawnId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CP.pawn_id = @p0", pawnId)
        End Sub

        ''' <summary>The current pledges of a claim.</summary>
        Public Shared Sub GetListByClaimID(ByVal claimId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CP.claim_id = @p0 AND " & Current & " ORDER BY CP.number_line", claimId)
        End Sub

        ''' <summary>The pledges of a claim with their archived versions.</summary>
        Public Shared Sub GetListByQueue(ByVal claimId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CP.claim_id = @p0 ORDER BY CP.number_line, CP.date_in", claimId)
        End Sub

        Public Shared Function GetRootPawnsByClaimID(ByVal claimId As Guid) As CreditorRegistryDS
            Return Fill(Nothing, Nothing, "CP.claim_id = @p0 AND " & Current & " ORDER BY CP.number_line", claimId)
        End Function

        ''' <summary>The current pledges of the claims of a group of co-creditors.</summary>
        Public Shared Sub GetListPawnForGroupClaimsByGroupId(ByVal groupId As Guid, ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Fill(ds, transaction, "CP.claim_id IN (SELECT CC.claim_id FROM CreditorClaim AS CC WHERE CC.claim_group_id = @p0) AND " & Current & " ORDER BY CP.number_line", groupId)
        End Sub

        ''' <summary>The pledges of the claims of a procedure, every version.</summary>
        Public Shared Sub GetList(ByVal manProcId As Guid, ByVal ds As CreditorRegistryDS)
            Fill(ds, Nothing, "CP.claim_id IN (SELECT CC.claim_id FROM CreditorClaim AS CC LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id WHERE CC.manproc_id = @p0 OR CR.manproc_id = @p1)", manProcId, manProcId)
        End Sub

        ''' <summary>The next line number of the pledges of a claim.</summary>
        Public Shared Function GetNextNumberLine(ByVal claimId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Long
            Dim value As Object = New BOQuery(transaction).Value("SELECT MAX(number_line) FROM CreditorClaimPawn WHERE claim_id = @p0", claimId)
            Return If(value Is Nothing, 0L, Convert.ToInt64(value)) + 1
        End Function

        ''' <summary>The date the previous version of the pledge was entered (Date.MinValue without one); with createArchive the pledge itself becomes the previous one.</summary>
        Public Shared Function GetPrevDate(ByVal row As CreditorClaimPawnRow, ByVal createArchive As Boolean) As Date
            If createArchive AndAlso Not row.Isdate_inNull() Then Return row.date_in
            Dim ds As CreditorRegistryDS = Fill(Nothing, Nothing, "CP.root_id = @p0 AND CP.pawn_id <> @p1", If(row.Isroot_idNull(), row.pawn_id, row.root_id), row.pawn_id)
            Dim dates As IEnumerable(Of Date) = ds.CreditorClaimPawn.Where(Function(p) Not p.Isdate_inNull()).Select(Function(p) p.date_in)
            Return If(dates.Any(), dates.Max(), Date.MinValue)
        End Function

        ''' <summary>The date the next pledge of the claim was entered (Date.MaxValue without one).</summary>
        Public Shared Function GetNextDate(ByVal row As CreditorClaimPawnRow) As Date
            If row.Isclaim_idNull() OrElse row.Isdate_inNull() Then Return Date.MaxValue
            Dim ds As CreditorRegistryDS = Fill(Nothing, Nothing, "CP.claim_id = @p0 AND CP.pawn_id <> @p1 AND CP.date_in > @p2 AND " & Current, row.claim_id, row.pawn_id, row.date_in)
            Dim dates As IEnumerable(Of Date) = ds.CreditorClaimPawn.Where(Function(p) Not p.Isdate_inNull()).Select(Function(p) p.date_in)
            Return If(dates.Any(), dates.Min(), Date.MaxValue)
        End Function

        ''' <summary>A new pledge of the data set (not yet added): a new id that is its own root.</summary>
        Public Shared Function NewCreditorClaimPawnRow(ByVal ds As CreditorRegistryDS) As CreditorClaimPawnRow
            Dim row As CreditorClaimPawnRow = ds.CreditorClaimPawn.NewCreditorClaimPawnRow()
            row.pawn_id = Guid.NewGuid()
            row.root_id = row.pawn_id
            Return row
        End Function

        ''' <summary>Saves the new pledges of the data set.</summary>
        Public Shared Sub Create(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            For Each row As CreditorClaimPawnRow In ds.CreditorClaimPawn
                If row.RowState = DataRowState.Added AndAlso row.Isroot_idNull() Then row.root_id = row.pawn_id
            Next
            Adapter(transaction).Update(ds.CreditorClaimPawn)
        End Sub

        Public Shared Sub UpdateAll(ByVal ds As CreditorRegistryDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.CreditorClaimPawn)
        End Sub

        ''' <summary>Saves an edited pledge; with createArchive the version before the edit stays as an archived row.</summary>
        Public Shared Sub Update(ByVal row As CreditorClaimPawnRow, ByVal originalRow As CreditorClaimPawnRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS)
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               If createArchive Then
                                                   Dim archive As New CreditorRegistryDS()
                                                   Dim archived As CreditorClaimPawnRow = archive.CreditorClaimPawn.NewCreditorClaimPawnRow()
                                                   Dim version As DataRowVersion = If(originalRow.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
                                                   For Each column As DataColumn In archive.CreditorClaimPawn.Columns
                                                       If originalRow.Table.Columns.Contains(column.ColumnName) Then archived(column) = originalRow(column.ColumnName, version)
                                                   Next
                                                   archived.pawn_id = Guid.NewGuid()
                                                   archived.root_id = row.pawn_id
                                                   archive.CreditorClaimPawn.AddCreditorClaimPawnRow(archived)
                                                   Adapter(tr).Update(archive.CreditorClaimPawn)
                                               End If
                                               Adapter(tr).Update(ds.CreditorClaimPawn)
                                           End Sub)
        End Sub

        ''' <summary>Deletes a pledge with its archived versions.</summary>
        Public Shared Sub Delete(ByVal pawnId As Guid)
            Call New BOQuery().Run("DELETE FROM CreditorClaimPawn WHERE pawn_id = @p0 OR root_id = @p1", pawnId, pawnId)
        End Sub

    End Class

End Namespace
