Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class GroupGridView
    Inherits ItemListPresenter

    Public Sub New(ueInfoText As IView)
        MyBase.New(ueInfoText)
    End Sub
End Class
End Namespace
