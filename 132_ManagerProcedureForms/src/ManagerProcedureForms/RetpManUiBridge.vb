' Implements IRetpManUiBridge from host state: current user id, license token, product version and
' edition, and posting of trade-message drafts.
Imports GARTARO.MonitoringProcedures.RETP
Imports OBVEVO.Interop

Namespace ManagerProcedureForms
Public Class RetpManUiBridge
    Implements IRetpManUiBridge

    Public Function GetCurrentUserId() As Guid Implements IRetpManUiBridge.GetCurrentUserId
        Return WorkspaceState.CurrentUser.Id
    End Function

    Public Function IsEnterprise() As Boolean Implements IRetpManUiBridge.IsEnterprise
        ' Enterprise here means the edition string equals "Enterprise".
        Return WorkspaceState.ProductEdition = "Enterprise"
    End Function

    Public Function GetToken() As String Implements IRetpManUiBridge.GetToken
        ' An empty string means no license is loaded.
        If (LicenseManager2.CurrentLicense IsNot Nothing) Then
            Return LicenseManager2.CurrentLicense.license_id
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetProductVersion() As String Implements IRetpManUiBridge.GetProductVersion
        Return OBVEVO.Common.Settings.Instance.PRODUCT_VERSION
    End Function

    Public Function GetProductEdition() As String Implements IRetpManUiBridge.GetProductEdition
        Return WorkspaceState.ProductEdition
    End Function

    ''' <summary>
    ''' Forwards to Elrolor.PostTradeMessage2, which takes the owner window before the message
    ''' schedule, so its argument order differs from this method's.
    ''' </summary>
    Public Sub PostEfrsbTradeDraft(deptorId As Guid, folderId As Guid, manProcId As Guid, messageSchedule As String, owner As IWin32Window) Implements IRetpManUiBridge.PostEfrsbTradeDraft
        Elrolor.PostTradeMessage2(deptorId, folderId, manProcId, owner, messageSchedule)
    End Sub
End Class
End Namespace
