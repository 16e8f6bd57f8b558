Imports OBVEVO.Data

Namespace CreditorClaims
    ''' <summary>
    ''' Holds the contact row ContactEditForm fills its fields from; a new holder takes over the
    ''' row of the one it is made from. Written from its caller.
    ''' </summary>
    Public Class ContactFilter
        Public _contact As ContactDS.ContactRow

        Public Sub New(source As ContactFilter)
            If source IsNot Nothing Then _contact = source._contact
        End Sub
    End Class
End Namespace
