' Answers for IKommersPubBridge with the current user's id, whether the product edition is exactly
' "Enterprise", and the current license id as a token.
Imports GARTARO.MonitoringProcedures.RSKS

Namespace CreditorClaims

    Public Class KommersPubBridge
        Implements IKommersPubBridge

        Public Function GetCurrentUserId() As Guid Implements IKommersPubBridge.GetCurrentUserId
            Return WorkspaceState.CurrentUser.Id
        End Function

        Public Function IsEnterprise() As Boolean Implements IKommersPubBridge.IsEnterprise
            Return WorkspaceState.ProductEdition = "Enterprise"
        End Function

        Public Function GetToken() As String Implements IKommersPubBridge.GetToken
            ' Without a current license the token is an empty string rather than Nothing.
            If Not LicenseManager2.CurrentLicense Is Nothing Then
                Return LicenseManager2.CurrentLicense.license_id
            End If
            Return String.Empty
        End Function
    End Class
End Namespace
