' Stores the most recently created instance in a shared property for other code to reach, and
' offers no right-hand toolbar actions.
Imports OBVEVO

Namespace Accounting
Public Class CardIndexController : Inherits ManagerProcedureForms.AnalyticsController
    ' Основной контролер
    Shared Property AnalyticsCardIndexControllerInstance As CardIndexController = Nothing

    Public Sub New(ByVal view As UIBase.IView)
        MyBase.New(view)
        AnalyticsCardIndexControllerInstance = Me
    End Sub

    Public Overrides ReadOnly Property RightToolbarActions As UIBase.Action()
        Get
            Return Nothing
        End Get
    End Property
End Class
End Namespace
