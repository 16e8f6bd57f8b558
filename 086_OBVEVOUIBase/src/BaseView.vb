''' <summary>
''' A plain view that stores the controller and state that BaseController, AMABaseController and
''' BaseState assign in their constructors. Both properties simply keep and return whatever is set.
''' </summary>
Public Class BaseView
    Implements IView
    Protected pController As IController = Nothing
    Protected pState As IState = Nothing
    Public Sub New()

    End Sub
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return Me.pController
        End Get
        Set(ByVal value As IController)
            pController = value
        End Set
    End Property

    Public Property State() As IState Implements IView.State
        Get
            Return pState
        End Get
        Set(ByVal value As IState)
            pState = value
        End Set
    End Property
End Class
