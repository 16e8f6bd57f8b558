' Bare state for the document grid, tied to its view through the base constructor.
Namespace CreditorClaims
    Public Class DocumentGridState
        Inherits OBVEVO.UIBase.BaseState
        Public Sub New(ByVal view As OBVEVO.UIBase.IView)
            MyBase.New(view)
        End Sub

    End Class
End Namespace
