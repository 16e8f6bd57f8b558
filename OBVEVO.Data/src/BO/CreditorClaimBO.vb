Imports OBVEVO.Data.CreditorRegistryDSTableAdapters

Namespace BO

    ''' <summary>The claims of the creditors' registry (CreditorClaim rows) and their versions.</summary>
    Public NotInheritable Class CreditorClaimBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads a claim into the given data set (a new one when none is given) and returns its
        ''' row, or Nothing when there is no such claim.
        ''' </summary>
        Public Shared Function GetById(ByVal claimId As Guid, Optional ByVal ds As CreditorRegistryDS = Nothing, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS.CreditorClaimRow
            If ds Is Nothing Then ds = New CreditorRegistryDS()
            Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
            adapter.FillById(ds.CreditorClaim, claimId)
            Return ds.CreditorClaim.FindByclaim_id(claimId)
        End Function

        ''' <summary>The current claims of a procedure, with the archived versions when asked.</summary>
        Public Shared Function GetAllByManProcId(ByVal manProcId As Guid, Optional ByVal withArchive As Boolean = False, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Dim result As New CreditorRegistryDS()
            Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
            adapter.FillByManProcId(result.CreditorClaim, manProcId, withArchive)
            Return result
        End Function

        ''' <summary>All versions of a claim (its claim group), newest first.</summary>
        Public Shared Function GetByClaimGroupId(ByVal claimGroupId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As CreditorRegistryDS
            Dim result As New CreditorRegistryDS()
            Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
            adapter.FillByClaimGroupId(result.CreditorClaim, claimGroupId)
            Return result
        End Function

        ''' <summary>A new claim row of the data set (not yet added): new id, its own claim group, not archived.</summary>
        Public Shared Function NewCreditorClaimRow(ByVal ds As CreditorRegistryDS) As CreditorRegistryDS.CreditorClaimRow
            Dim row As CreditorRegistryDS.CreditorClaimRow = ds.CreditorClaim.NewCreditorClaimRow()
            row.claim_id = Guid.NewGuid()
            row.claim_group_id = row.claim_id
            row.root_id = row.claim_id
            row.is_archive = False
            row.datetime_added = Date.Now
            Return row
        End Function

        ''' <summary>
        ''' Saves the new claims of the data set; a claim without a line number gets the next one of
        ''' its procedure and part. The note is kept with each new claim that has none.
        ''' </summary>
        Public Shared Sub Create(ByVal ds As CreditorRegistryDS, ByVal note As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
            Dim lastNumbers As New Dictionary(Of String, Integer)
            For Each row As CreditorRegistryDS.CreditorClaimRow In ds.CreditorClaim
                If row.RowState <> DataRowState.Added Then Continue For
                If row.Isnumber_lineNull() AndAlso Not row.Ismanproc_idNull() Then
                    Dim part As Integer = If(row.IspartNull(), 0, row.part)
                    Dim key As String = row.manproc_id.ToString() & "|" & part
                    Dim last As Integer
                    If Not lastNumbers.TryGetValue(key, last) Then last = adapter.GetMaxNumberLine(row.manproc_id, part)
                    row.number_line = last + 1
                    lastNumbers(key) = row.number_line
                End If
                If row.IsnoteNull() AndAlso Not String.IsNullOrEmpty(note) Then row.note = note
                If row.Issave_changed_dateNull() Then row.save_changed_date = Date.Now
            Next
            adapter.Update(ds.CreditorClaim)
        End Sub

        ''' <summary>
        ''' Saves an edited claim. With createArchive the version before the edit is kept as an
        ''' archived row of the same claim group (a new id, pointing at the edited claim by next_id,
        ''' which in turn points back by prev_id). With commit the transaction (when one is given)
        ''' is committed afterwards, and rolled back on failure.
        ''' </summary>
        Public Shared Sub Update(ByVal row As CreditorRegistryDS.CreditorClaimRow, ByVal originalRow As CreditorRegistryDS.CreditorClaimRow, ByVal createArchive As Boolean, ByVal ds As CreditorRegistryDS, ByVal transaction As IDbTransaction, ByVal commit As Boolean)
            Try
                Dim adapter As New CreditorClaimTableAdapter() With {.Transaction = transaction}
                If createArchive Then
                    Dim archive As New CreditorRegistryDS()
                    Dim archived As CreditorRegistryDS.CreditorClaimRow = archive.CreditorClaim.NewCreditorClaimRow()
                    Dim source As DataRow = originalRow
                    Dim version As DataRowVersion = If(originalRow.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
                    For Each column As DataColumn In archive.CreditorClaim.Columns
                        If ds.CreditorClaim.Columns.Contains(column.ColumnName) Then archived(column) = source(column.ColumnName, version)
                    Next
                    archived.claim_id = Guid.NewGuid()
                    archived.is_archive = True
                    archived.next_id = row.claim_id
                    archive.CreditorClaim.AddCreditorClaimRow(archived)
                    adapter.Update(archive.CreditorClaim)
                    row.prev_id = archived.claim_id
                End If
                row.save_changed_date = Date.Now
                adapter.Update(ds.CreditorClaim)
                If commit AndAlso transaction IsNot Nothing Then transaction.Commit()
            Catch
                If commit AndAlso transaction IsNot Nothing Then transaction.Rollback()
                Throw
            End Try
        End Sub

    End Class

End Namespace
