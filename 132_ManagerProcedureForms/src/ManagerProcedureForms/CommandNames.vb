' Command name constants, each equal to its own identifier, used to dispatch controller commands.
Namespace ManagerProcedureForms
    Public NotInheritable Class CommandNames
        Public Const RefreshWebBrowser As String = "RefreshWebBrowser"

        Public Const SendRegistrationData As String = "SendRegistrationData"
    End Class
End Namespace
