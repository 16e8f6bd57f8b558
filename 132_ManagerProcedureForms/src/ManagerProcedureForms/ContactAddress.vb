Imports Newtonsoft.Json

Namespace ManagerProcedureForms

    ''' <summary>
    ''' A contact picked or edited for the manager report page: its name, its composed address and
    ''' its id, under the keys of the recipients page's contact model.
    ''' </summary>
    Public Class ContactAddress(Of TTitle, TAddress, TContactId)

        Public Sub New(title As TTitle, address As TAddress, contactId As TContactId)
            Me.Title = title
            Me.Address = address
            Me.ContactId = contactId
        End Sub

        <JsonProperty("title")>
        Public Property Title As TTitle

        <JsonProperty("address")>
        Public Property Address As TAddress

        <JsonProperty("contact_id")>
        Public Property ContactId As TContactId

    End Class

End Namespace
