Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
    ''' <summary>
    ''' Holds the contact row ContactEditForm fills its fields from; a new holder takes over the
    ''' row of the one it is made from. MatchesPassport tells whether a passport category is the
    ''' contact's.
    ''' </summary>
    Public Class ContactFilter
        Public _contact As ContactDS.ContactRow

        Public Sub New(source As ContactFilter)
            If source IsNot Nothing Then _contact = source._contact
        End Sub

        Public Function MatchesPassport(category As KeyValue) As Boolean
            Return category.Key = _contact.passport_id
        End Function
    End Class
End Namespace
