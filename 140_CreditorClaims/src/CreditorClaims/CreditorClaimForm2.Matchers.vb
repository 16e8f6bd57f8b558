' Implements two of the form's external creditor calls and holds predicate classes for selecting
' claim rows. The address call round-trips JSON: it unwraps a string literal, parses it with
' ContactMapper and serializes the result. Each filter keeps its criteria in public fields and
' tests one row per call.
Imports Morpher
Imports OBVEVO.EFRSB.DB
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Imports Newtonsoft.Json
Imports GALRIRIX.API
Imports OBVEVO.ActionLog
Imports OBVEVO.WebForms.Interfaces.SharedDataForDocumentFilling

Namespace CreditorClaims
Partial Public Class CreditorClaimForm2
    Inherits Form
    Implements IExternalCreditor

#Region "Парсинг адресов, загрузка реквизитов"

    Public Function ParseMimelioAddress(ByVal fullAddressJson As String) As String Implements IExternalCreditor.ParseMimelioAddress
        ' fullAddressJson must be a JSON string literal, which is unwrapped before parsing. A JSON object or
        ' array cannot pass through CStr and throws InvalidCastException. The parsed address is
        ' returned as JSON.
        Return JsonConvert.SerializeObject(ContactMapper.ParseAddress(CStr(JsonConvert.DeserializeObject(fullAddressJson))))
    End Function

    Public Function GetBankRequisites(ByVal inn As String) As String Implements IExternalCreditor.GetBankRequisites

        ' Callers always receive an empty string, whatever inn holds.
        Return String.Empty
    End Function

#End Region

    ''' <summary>
    ''' Predicate that is True only for ids missing from the form's _contactIds collection.
    ''' </summary>
    Private Function IsNotInContactIds(ByVal contactId As Guid) As Boolean
        Return Not _contactIds.Contains(contactId)
    End Function

    Friend NotInheritable Class ContactClaimFilter
        Public ContactId As Guid

        ''' <summary>
        ''' Passing Nothing leaves ContactId at Guid.Empty, which then matches only rows whose
        ''' contact id is Guid.Empty.
        ''' </summary>
        Public Sub New(ByVal other As ContactClaimFilter)
            If other IsNot Nothing Then
                ContactId = other.ContactId
            End If
        End Sub

        Friend Function MatchesContact(ByVal row As CreditorRegistryDS.CreditorClaimRow) As Boolean
            Return row._contact_id = ContactId
        End Function
    End Class

    Friend NotInheritable Class ClaimExclusionFilter
        Public Claim As CreditorRegistryDS.CreditorClaimRow
        Public Owner As CreditorClaimForm2

        ''' <summary>
        ''' Only Claim is copied; Owner must be assigned separately before IsUnlinkedOtherClaim,
        ''' which reads Owner._coOwnerIds.
        ''' </summary>
        Public Sub New(ByVal other As ClaimExclusionFilter)
            If other IsNot Nothing Then
                Claim = other.Claim
            End If
        End Sub

        ''' <summary>
        ''' Keeps a row only if its claim_id differs from the held claim's and its contact is not
        ''' among the owner's co-owner ids.
        ''' </summary>
        Friend Function IsUnlinkedOtherClaim(ByVal row As CreditorRegistryDS.CreditorClaimRow) As Boolean
            Return row.claim_id <> Claim.claim_id AndAlso Not Owner._coOwnerIds.Contains(row._contact_id)
        End Function
    End Class

End Class
End Namespace
