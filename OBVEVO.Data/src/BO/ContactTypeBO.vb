Imports OBVEVO.Data.ContactTypeDSTableAdapters

Namespace BO

    ''' <summary>The contact types (ContactType rows: a person, a court, a company, the press, a bank …).</summary>
    Public NotInheritable Class ContactTypeBO

        Private Sub New()
        End Sub

        Public Shared Function GetAll() As ContactTypeDS
            Dim result As New ContactTypeDS()
            Call New ContactTypeTableAdapter().FillBy(result.ContactType, "ORDER BY CT.name")
            Return result
        End Function

        Public Shared Function GetById(ByVal typeId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ContactTypeDS
            Dim result As New ContactTypeDS()
            Call New ContactTypeTableAdapter() With {.Transaction = transaction}.FillBy(result.ContactType, "CT.type_id = @p0", typeId)
            Return result
        End Function

    End Class

End Namespace
