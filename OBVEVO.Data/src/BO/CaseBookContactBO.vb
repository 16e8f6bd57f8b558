Imports GARTARO.Domain

Namespace BO

    ''' <summary>The creditor contacts made from the claims the court cases (casebook) list.</summary>
    Public NotInheritable Class CaseBookContactBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A contact for a creditor known by INN/OGRN: a person for a 12-digit INN, else an
        ''' organisation, with the full and short names, address, INN and OGRN. Returns its id.
        ''' </summary>
        Public Shared Function CreateContactWithInnOgrn(ByVal claim As CourtCreditorClaim) As Guid
            Dim isPerson As Boolean = Not String.IsNullOrEmpty(claim.CreditorINN) AndAlso claim.CreditorINN.Trim().Length = 12 AndAlso String.IsNullOrEmpty(claim.CreditorOGRN)
            Return Create(claim, If(isPerson, DBCommon.ContactType.Person, DBCommon.ContactType.Company))
        End Function

        ''' <summary>A contact for a creditor known only by name (an organisation with the name and address). Returns its id.</summary>
        Public Shared Function CreateContactWithoutInnOgrn(ByVal claim As CourtCreditorClaim) As Guid
            Return Create(claim, DBCommon.ContactType.Company)
        End Function

        Private Shared Function Create(ByVal claim As CourtCreditorClaim, ByVal type As DBCommon.ContactType) As Guid
            Dim ds As New ContactDS()
            Dim row As ContactDS.ContactRow = ContactBO.NewContactRow(ds)
            row.type_id = DBCommon.GetGuid(type)
            If type = DBCommon.ContactType.Person Then
                Dim parts As String() = If(claim.CreditorName, String.Empty).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length > 0 Then row.lastname = parts(0)
                If parts.Length > 1 Then row.firstname = parts(1)
                If parts.Length > 2 Then row.middlename = String.Join(" ", parts.Skip(2))
            Else
                row.lastname = If(claim.CreditorName, String.Empty).Trim()
                If Not String.IsNullOrWhiteSpace(claim.CreditorShortName) Then row.shortname = claim.CreditorShortName.Trim()
            End If
            If Not String.IsNullOrWhiteSpace(claim.CreditorAdress) Then row.a_address = claim.CreditorAdress.Trim()
            If Not String.IsNullOrWhiteSpace(claim.CreditorINN) Then row.inn = claim.CreditorINN.Trim()
            If Not String.IsNullOrWhiteSpace(claim.CreditorOGRN) Then row.ogrn = claim.CreditorOGRN.Trim()
            ds.Contact.AddContactRow(row)
            Return ContactBO.Create(ds)
        End Function

    End Class

End Namespace
