' Shared command name strings, so senders and handlers match the same text.
Namespace CreditorClaims
Public NotInheritable Class CommandNames
    Public Const RefreshWebBrowserCommand As String = "RefreshWebBrowser"
    Public Const SendRegistrationDataCommand As String = "SendRegistrationData"

End Class
End Namespace
