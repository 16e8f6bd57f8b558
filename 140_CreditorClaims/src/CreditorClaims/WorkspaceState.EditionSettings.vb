Namespace CreditorClaims
    Partial Public Class WorkspaceState

        ''' <summary>
        ''' Hands the running edition (ProductEdition) to the settings library, whose edition the application sets at
        ''' runtime (IEditionSettings.ProductEdition; nothing else sets it). Run after each section's view is loaded.
        ''' </summary>
        Public Shared Sub SetEditSettings()
            GARTARO.Settings.CommonSettings.AMASettings.ProductEdition =
                CType([Enum].Parse(GetType(GARTARO.Settings.Model.ProductEditions), ProductEdition), GARTARO.Settings.Model.ProductEditions)
        End Sub

    End Class
End Namespace
