Namespace CreditorClaims
    Partial Public Class WorkspaceState

        ''' <summary>
        ''' Hands the running edition (ProductEdition) to the settings library, whose edition the application sets at
        ''' runtime (127 IEditionSettings.ProductEdition; nothing else sets it). Run after each section's view is loaded.
        ''' Written from its caller (132 MainForm.Sections, as AppSession.Instance.SetEditSettings).
        ''' </summary>
        Public Shared Sub SetEditSettings()
            GARTARO.Settings.CommonSettings.AMASettings.ProductEdition =
                CType([Enum].Parse(GetType(GARTARO.Settings.Model.ProductEditions), ProductEdition), GARTARO.Settings.Model.ProductEditions)
        End Sub

    End Class
End Namespace
