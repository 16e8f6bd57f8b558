Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ListGridView
    Inherits ItemListPresenter

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
