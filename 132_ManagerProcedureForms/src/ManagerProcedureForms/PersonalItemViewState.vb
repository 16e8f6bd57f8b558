' Adds no members; it only passes the view to DataSourceView.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class PersonalItemViewState
    Inherits DataSourceView

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
