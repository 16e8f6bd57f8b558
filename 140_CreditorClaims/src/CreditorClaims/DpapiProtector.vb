Imports System.Security.Cryptography

Namespace CreditorClaims
    ''' <summary>
    ''' Protects data with the system's data protection (DPAPI) for the machine or the current user;
    ''' LicenseKeys keeps the licence request this way on newer Windows versions.
    ''' </summary>
    Friend Class DpapiProtector

        Public Enum Store
            USE_MACHINE_STORE
            USE_USER_STORE
        End Enum

        Private ReadOnly _scope As DataProtectionScope

        Public Sub New(ByVal kind As Store)
            _scope = If(kind = Store.USE_MACHINE_STORE, DataProtectionScope.LocalMachine, DataProtectionScope.CurrentUser)
        End Sub

        Public Function Encrypt(ByVal data As Byte(), ByVal entropy As Byte()) As Byte()
            Return ProtectedData.Protect(data, entropy, _scope)
        End Function

        Public Function Decrypt(ByVal data As Byte(), ByVal entropy As Byte()) As Byte()
            Return ProtectedData.Unprotect(data, entropy, _scope)
        End Function

    End Class
End Namespace
