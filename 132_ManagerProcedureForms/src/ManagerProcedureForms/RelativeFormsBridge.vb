' Implements IRelativePropsBridge with three services: a modal address editor, a JSON block of
' search settings and a subdivision lookup. The address dialog is owned by the window given to the
' constructor, or has no explicit owner. Both the settings and the lookup depend on the current
' license id. The lookup reuses one PassportDocumentController created on first use.
Imports OBVEVO.Common
Imports GARTARO.Debtor.Seed.Interfaces
Imports OBVEVO.Domain
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports OBVEVO.Domain.PassportDocument
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Search
Imports OBVEVO.Common.Settings


Namespace ManagerProcedureForms
    Public Class RelativeFormsBridge
        Implements IRelativePropsBridge

        Private ReadOnly _form As IWin32Window
        ''' <summary>
        ''' Created lazily by GetSubdivisionByQuery and then reused for the life of the bridge.
        ''' </summary>
        Dim _passportController As PassportDocumentController

        Public Sub New(Optional owner As IWin32Window = Nothing)
            _form = owner
        End Sub


        ''' <summary>
        ''' Returns the edited address only when the dialog ends with OK. Otherwise the same object
        ''' passed in comes back.
        ''' </summary>
        Public Function EditAddress(currentAddress As Address.Address) As Address.Address _
            Implements IRelativePropsBridge.EditAddress

            Dim addressForm = New OBVEVO.WebForms.AddressForm.FormAddress(currentAddress, Nothing)
            addressForm.Text = "Адрес регистрации"
            If addressForm.ShowDialog(_form) = DialogResult.OK Then
                currentAddress = addressForm.Address
            End If

            Return currentAddress
        End Function

        ''' <summary>
        ''' Reports problems inside the JSON rather than by exceptions. A failed license read keeps
        ''' the token empty and sets SearchAvailable False. Any other failure yields a fallback
        ''' object with empty strings and both flags False. SupportIsActive compares against the
        ''' current time: a MaxSupportDate one day ahead gives True, and one a minute past gives
        ''' False.
        ''' </summary>
        Function GetSearchOptions() As String Implements IRelativePropsBridge.GetSearchOptions

            Dim result As String

            Try
                Dim token As String = String.Empty
                Dim enableSearch As Boolean = True
                Dim searchUrl As String

                Try
                    token = LicenseManager2.CurrentLicense.license_id
                Catch ex As Exception
                    enableSearch = False
                End Try

                ' Formatting through {0} turns the setting into a string; a Nothing value becomes
                ' an empty string.
                searchUrl = String.Format("{0}", OBVEVO.Common.Settings.Instance.ALinkAnalytics)
                Dim actual As Boolean = WorkspaceState.MaxSupportDate >= DateTime.Now

                result = JsonConvert.SerializeObject(New SearchSettings() With {
                                                         .Token = token,
                                                         .SearchUrl = searchUrl,
                                                         .SupportIsActive = actual,
                                                         .SearchAvailable = enableSearch,
                                                         .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
                                                     })
            Catch ex As Exception
                result = JsonConvert.SerializeObject(New SearchSettings() With {
                                                        .Token = String.Empty,
                                                        .SearchUrl = String.Empty,
                                                        .SupportIsActive = False,
                                                        .SearchAvailable = False,
                                                        .Version = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
                                                     })
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Builds the controller on the first call, using the current license id. If that read
        ''' throws, the exception reaches the caller and the next call tries again.
        ''' </summary>
        Function GetSubdivisionByQuery(query As String, Optional filter As String = Nothing) As IEnumerable(Of SubdivisionInfo) _
            Implements IRelativePropsBridge.GetSubdivisionByQuery

            If _passportController Is Nothing Then
                _passportController = New PassportDocumentController(LicenseManager2.CurrentLicense.license_id)

            End If

            Return _passportController.FindSubdivisionsByQuery(query, filter)
        End Function
    End Class
End Namespace
