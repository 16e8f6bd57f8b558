' Gives the relative-properties UI three desktop services: an address editing dialog, search
' settings serialized as JSON, and passport subdivision lookups. Dialogs are owned by the window
' passed to the constructor, which may be Nothing. The passport controller is created on the first
' lookup and reused afterwards.
Imports GARTARO.Debtor.Seed.Interfaces
Imports OBVEVO.Domain.Search
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports OBVEVO.Domain.PassportDocument
Imports OBVEVO.Data
Imports System.Windows.Forms
Imports OBVEVO.WebForms

Namespace CreditorClaims
Public Class RelativePropsBridge
    Implements IRelativePropsBridge

    Private ReadOnly _owner As System.Windows.Forms.IWin32Window

    Private _passportController As GARTARO.Data.CS.PassportDocument.Controller.PassportDocumentController

    Sub New(Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)
        _owner = owner
    End Sub

    Public Function EditAddress(ByVal address As Global.OBVEVO.Domain.Address.Address) As Global.OBVEVO.Domain.Address.Address Implements IRelativePropsBridge.EditAddress
        Using f As New AddressForm.FormAddress(address, Nothing)
        f.Text = "Адрес регистрации"
        ' If the dialog is cancelled, the address passed in is returned unchanged. The form is
        ' disposed either way.
        If f.ShowDialog(_owner) = DialogResult.OK Then
            address = f.Address
        End If
        End Using
        Return address
    End Function

    Public Function GetSearchOptions() As String Implements IRelativePropsBridge.GetSearchOptions
        Try
            Dim paramLicenseId As String = String.Empty
            Dim available As Boolean = True
            ' If reading the current license fails, the token stays empty and search is marked
            ' unavailable, but the other settings are still built.
            Try
                paramLicenseId = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                available = False
            End Try
            Dim address As String = OBVEVO.Common.Settings.Instance.ALinkAnalytics.ToString()
            ' Support counts as active while the maximum support date is now or later.
            Dim isActive As Boolean = WorkspaceState.MaxSupportDate >= Date.Now
            Dim result = Newtonsoft.Json.JsonConvert.SerializeObject(New SearchSettings() With {.Token = paramLicenseId,
                             .SearchUrl = address, .SupportIsActive = isActive, .SearchAvailable = available,
                                                              .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
            Return result
        Catch ex As Exception
            ' Any other failure returns a fallback with search disabled, keeping only the product
            ' version.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(New SearchSettings() With {.Token = String.Empty,
                             .SearchUrl = String.Empty, .SupportIsActive = False, .SearchAvailable = False,
                                                              .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL})
        End Try
    End Function

    Public Function GetSubdivisionByQuery(ByVal query As String, Optional ByVal regCode As String = Nothing) As IEnumerable(Of SubdivisionInfo) Implements IRelativePropsBridge.GetSubdivisionByQuery
        ' Created on the first call with the license id current at that moment, and reused by
        ' later calls.
        If _passportController Is Nothing Then _passportController = New GARTARO.Data.CS.PassportDocument.Controller.PassportDocumentController(LicenseManager2.CurrentLicense.license_id)
        Return _passportController.FindSubdivisionsByQuery(query, regCode)
    End Function

End Class
End Namespace
