' Supplies the current user's id, an enterprise flag and the current license id as a token to the
' RSKS side through IKommersPubBridge.
Imports GARTARO.MonitoringProcedures.RSKS

Namespace ManagerProcedureForms
Public Class KommersPubBridge
    Implements IKommersPubBridge

    Public Function GetCurrentUserId() As Guid Implements IKommersPubBridge.GetCurrentUserId
        Return WorkspaceState.CurrentUser.Id
    End Function

    Public Function IsEnterprise() As Boolean Implements IKommersPubBridge.IsEnterprise
        Return OBVEVO.Common.Common.g_IsProPlus
    End Function

    Public Function GetToken() As String Implements IKommersPubBridge.GetToken
        ' With no license loaded, the token falls back to an empty string.
        If (LicenseManager2.CurrentLicense IsNot Nothing) Then
            Return LicenseManager2.CurrentLicense.license_id
        Else
            Return String.Empty
        End If
    End Function
End Class
End Namespace
