Imports GARTARO.Domain
Imports OBVEVO.Data.CreditorRegistryDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The claims the court cases (casebook) list and the registry's claims made from them:
    ''' drafts (not included) tied to the court act by casebook_doc_id, found again by the act,
    ''' creditor and sum so that a second download makes none twice.
    ''' </summary>
    Public NotInheritable Class CaseBookCreditorClaimBO

        Private Sub New()
        End Sub

        Private Const Current As String = "(CC.is_archive IS NULL OR CC.is_archive = @p1)"

        Private Shared Function Find(ByVal condition As String, ByVal ParamArray values As Object()) As CreditorRegistryDS
            Dim ds As New CreditorRegistryDS()
            Call New CreditorClaimTableAdapter().FillBy(ds.CreditorClaim, condition, values)
            Return ds
        End Function

        ''' <summary>The current claims of a creditor entry (with the interest records that point at them).</summary>
        Public Shared Function GetCreditorClaimsByRegistryId(ByVal registryId As Guid) As CreditorRegistryDS
            Return Find("CC.registry_id = @p0 AND " & Current & " ORDER BY CC.number_line", registryId, False)
        End Function

        ''' <summary>The claims made from the court act for the creditor of that name.</summary>
        Public Shared Function GetClaimByCaseBookDocAndCreditorName(ByVal caseBookDocId As Guid, ByVal creditorName As String) As CreditorRegistryDS
            Return Find("CC.casebook_doc_id = @p0 AND " & Current & " AND (CR.name = @p2 OR C.lastname = @p3 OR C.shortname = @p4)",
                caseBookDocId, False, creditorName, creditorName, creditorName)
        End Function

        ''' <summary>The claims made from the court act in the creditor entry of the contact in the procedure with the sum.</summary>
        Public Shared Function GetClaimByCasebookInfo(ByVal caseBookDocId As Guid, ByVal registryId As Guid, ByVal contactId As Guid, ByVal manProcId As Guid, ByVal claimSum As Decimal) As CreditorRegistryDS
            Return Find("CC.casebook_doc_id = @p0 AND " & Current & " AND CC.registry_id = @p2 AND CR.contact_id = @p3 AND CR.manproc_id = @p4 AND CC.claim_sum = @p5",
                caseBookDocId, False, registryId, contactId, manProcId, claimSum)
        End Function

        ''' <summary>The procedure's current claims as the casebook compares them: creditor, INN/OGRN, queue, part, sum and court act.</summary>
        Public Shared Function GetClaimsByManProcId(ByVal manProcId As Guid) As List(Of CourtCreditorClaim)
            Dim ds As New CreditorRegistryDS()
            Call New CreditorRegistryTableAdapter().FillByManProcId(ds.CreditorRegistry, manProcId)
            Dim claims As CreditorRegistryDS = Find("CR.manproc_id = @p0 AND " & Current & " ORDER BY CC.number_line", manProcId, False)
            Dim contacts As New Dictionary(Of Guid, ContactDS.ContactRow)
            Dim result As New List(Of CourtCreditorClaim)
            For Each row As CreditorRegistryDS.CreditorClaimRow In claims.CreditorClaim
                Dim entry As CreditorRegistryDS.CreditorRegistryRow = If(row.Isregistry_idNull(), Nothing, ds.CreditorRegistry.FindByregistry_id(row.registry_id))
                Dim contact As ContactDS.ContactRow = Nothing
                If entry IsNot Nothing AndAlso Not entry.Iscontact_idNull() AndAlso Not contacts.TryGetValue(entry.contact_id, contact) Then
                    contact = ContactBO.GetById(entry.contact_id).Contact.FirstOrDefault()
                    contacts(entry.contact_id) = contact
                End If
                result.Add(New CourtCreditorClaim With {
                    .Id = row.claim_id,
                    .ManProcId = manProcId,
                    .CreditorName = If(contact IsNot Nothing, ContactBO.GetFullName(contact), If(row.Is_nameNull(), String.Empty, row._name)),
                    .CreditorShortName = If(contact Is Nothing OrElse contact.IsshortnameNull(), String.Empty, contact.shortname),
                    .CreditorAdress = If(contact Is Nothing OrElse contact.Isa_addressNull(), String.Empty, contact.a_address),
                    .CreditorINN = If(contact Is Nothing OrElse contact.IsinnNull(), String.Empty, contact.inn),
                    .CreditorOGRN = If(contact Is Nothing OrElse contact.IsogrnNull(), String.Empty, contact.ogrn),
                    .CasebookDocId = If(row.Iscasebook_doc_idNull(), Guid.Empty, row.casebook_doc_id),
                    .QueueNumber = If(entry Is Nothing OrElse entry.IsqueueNull(), CByte(0), entry.queue),
                    .Part = If(entry Is Nothing OrElse entry.IspartNull(), CByte(0), entry.part),
                    .Status = If(row.IsstatusNull(), 0, CInt(row.status)),
                    .ClaimSum = If(row.Isclaim_sumNull(), 0D, row.claim_sum),
                    .Commitment = If(row.IscommitmentNull(), String.Empty, row.commitment)})
            Next
            Return result
        End Function

        ''' <summary>Ties the claims to the court acts their CasebookDocId names.</summary>
        Public Shared Sub UpdateClaimsCaseBookId(ByVal claims As IEnumerable(Of CourtCreditorClaim))
            BOQuery.InTransaction(Nothing, Sub(tr)
                                               Dim query As New BOQuery(tr)
                                               For Each claim As CourtCreditorClaim In claims
                                                   query.Run("UPDATE CreditorClaim SET casebook_doc_id = @p0 WHERE claim_id = @p1", claim.CasebookDocId, claim.Id)
                                               Next
                                           End Sub)
        End Sub

        ''' <summary>
        ''' A draft claim of the creditor entry made from the casebook's claim: its sum, queue, part
        ''' and obligation, not included, with the court act as its reason ("&lt;type&gt; от
        ''' &lt;date&gt; &lt;name&gt;") and claim date. Returns its id.
        ''' </summary>
        Public Shared Function CreateClaim(ByVal claim As CourtCreditorClaim, ByVal registryId As Guid, ByVal courtDoc As CourtDocInfo, ByVal docTypeName As String) As Guid
            Dim ds As New CreditorRegistryDS()
            Dim row As CreditorRegistryDS.CreditorClaimRow = CreditorClaimBO.NewCreditorClaimRow(ds)
            row.registry_id = registryId
            row.manproc_id = claim.ManProcId
            row.queue = claim.QueueNumber
            row.part = claim.Part
            row.claim_sum = claim.ClaimSum
            row.stated_claim_amount = claim.ClaimSum
            row.include = False
            row.status = CByte(claim.Status)
            row.casebook_doc_id = claim.CasebookDocId
            If Not String.IsNullOrWhiteSpace(claim.Commitment) Then row.commitment = claim.Commitment
            If courtDoc IsNot Nothing Then
                row.reason = String.Join(" ", {docTypeName, If(courtDoc.PublishDate = Date.MinValue, "", "от " & courtDoc.PublishDate.ToString("dd.MM.yyyy")), courtDoc.Name}.Where(Function(p) Not String.IsNullOrWhiteSpace(p)))
                If courtDoc.PublishDate <> Date.MinValue Then row.claim_date = courtDoc.PublishDate
            End If
            ds.CreditorClaim.AddCreditorClaimRow(row)
            CreditorClaimBO.Create(ds, String.Empty)
            Return row.claim_id
        End Function

    End Class

End Namespace
