Imports OBVEVO.Data.CommitmentDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The kinds of obligations a creditor's claim may rest on (Commitment rows, a claim's
    ''' commitment_id); claims of a non-voting kind give no vote at the meetings.
    ''' </summary>
    Public NotInheritable Class CommitmentBO

        Private Sub New()
        End Sub

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As CommitmentDS
            Dim result As New CommitmentDS()
            Call New CommitmentTableAdapter().FillBy(result.Commitment, condition, values)
            Return result
        End Function

        Public Shared Function GetAll() As CommitmentDS
            Return Find("ORDER BY CM.commitment_name")
        End Function

        Public Shared Function GetById(ByVal commitmentId As Guid) As CommitmentDS
            Return Find("CM.commitment_id = @p0", commitmentId)
        End Function

        ''' <summary>Whether claims of the kind give no vote at the meetings.</summary>
        Public Shared Function IsNonVoting(ByVal commitmentId As Guid) As Boolean
            Dim row As CommitmentDS.CommitmentRow = GetById(commitmentId).Commitment.FirstOrDefault()
            Return row IsNot Nothing AndAlso Not row.Isnon_votingNull() AndAlso row.non_voting
        End Function

        ''' <summary>A new kind row of the data set (not yet added) with a new id, voting.</summary>
        Public Shared Function NewCommitmentRow(ByVal ds As CommitmentDS) As CommitmentDS.CommitmentRow
            Dim row As CommitmentDS.CommitmentRow = ds.Commitment.NewCommitmentRow()
            row.commitment_id = Guid.NewGuid()
            row.non_voting = False
            Return row
        End Function

        Public Shared Sub Create(ByVal ds As CommitmentDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Update(ds, transaction)
        End Sub

        Public Shared Sub Update(ByVal ds As CommitmentDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Call New CommitmentTableAdapter() With {.Transaction = transaction}.Update(ds.Commitment)
        End Sub

        Public Shared Sub Delete(ByVal commitmentId As Guid)
            Call New BOQuery().Run("DELETE FROM Commitment WHERE commitment_id = @p0", commitmentId)
        End Sub

    End Class

End Namespace
