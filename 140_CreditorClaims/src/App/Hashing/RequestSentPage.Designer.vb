Namespace App.Hashing
Partial Class RequestSentPage
    Inherits CreditorClaims.ExtBrowserControl

    Protected Overrides Sub Dispose(disposing As Boolean)

        If disposing Then
            RemoveHandler Browser.ProgressChanged, AddressOf Browser_ProgressChanged
            If _closeElement IsNot Nothing Then
                RemoveHandler _closeElement.Click, AddressOf PauDialog_Click
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
