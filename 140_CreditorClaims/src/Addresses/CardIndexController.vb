' Controller for a card index view. It records the latest constructed instance in a shared
' property and offers no right-side toolbar actions.
Namespace Addresses
Public Class CardIndexController
    Inherits CreditorClaims.AnalyticsController

    Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        AnalyticsCardIndexControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As OBVEVO.UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property

    Public Shared Property AnalyticsCardIndexControllerInstance As CardIndexController

End Class
End Namespace
