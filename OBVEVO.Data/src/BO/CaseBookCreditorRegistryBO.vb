Imports GARTARO.Domain

Namespace BO

    ''' <summary>The creditor entries of the registry made from the claims the court cases (casebook) list.</summary>
    Public NotInheritable Class CaseBookCreditorRegistryBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A creditor entry of the claim's procedure, queue and part for the contact, with the
        ''' next creditor number and line number. Returns its id.
        ''' </summary>
        Public Shared Function CreateRegistryFromCasebookData(ByVal claim As CourtCreditorClaim, ByVal contactId As Guid) As Guid
            Dim ds As New CreditorRegistryDS()
            Dim row As CreditorRegistryDS.CreditorRegistryRow = CreditorRegistryBO.NewCreditorRegistryRow(ds)
            row.manproc_id = claim.ManProcId
            row.contact_id = contactId
            row.queue = claim.QueueNumber
            row.part = claim.Part
            If Not String.IsNullOrWhiteSpace(claim.CreditorName) Then row.name = claim.CreditorName.Trim()
            If Not String.IsNullOrWhiteSpace(claim.CreditorAdress) Then row.address = claim.CreditorAdress.Trim()
            row.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(claim.ManProcId, contactId)
            row.number_line = CreditorRegistryBO.GetNextNumberLine(claim.ManProcId, claim.QueueNumber, claim.Part)
            ds.CreditorRegistry.AddCreditorRegistryRow(row)
            CreditorRegistryBO.CreateCreditorRegistry(ds)
            Return row.registry_id
        End Function

    End Class

End Namespace
