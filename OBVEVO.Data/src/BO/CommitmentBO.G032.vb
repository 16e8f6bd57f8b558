Imports OBVEVO.Data.CommitmentDSTableAdapters

Namespace BO

    ''' <summary>The kinds of obligations (Commitment): the list the look-ups offer.</summary>
    Partial Public NotInheritable Class CommitmentBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll() As CommitmentDS
            Dim result As New CommitmentDS()
            Call New CommitmentTableAdapter().Fill(result.Commitment)
            Return result
        End Function

    End Class

End Namespace

Namespace CommitmentDSTableAdapters

    ''' <summary>Reads and writes Commitment rows.</summary>
    Public Class CommitmentTableAdapter
        Inherits TableAdapterBase

        Public Sub New()
            MyBase.New("Commitment", "SELECT C.* FROM Commitment AS C", "commitment_id")
        End Sub

        Public Function Fill(ByVal table As CommitmentDS.CommitmentDataTable) As Integer
            Return FillWhere(table, "ORDER BY C.commitment_name")
        End Function

    End Class

End Namespace
