' Variant of FilterSimple for the second filter slot. The base argument gets the "SecondFilter."
' prefix, and IsCurrent checks CurrentFilter.Second instead of First.
Imports GARTARO.Filters.Core

Namespace OBVEVO.UI

Public Class SecondFilterSimple
    Inherits FilterSimple

    Public Sub New(ManagerProcedureListDataTable As String)
        MyBase.New(ManagerProcedureListDataTable, "SecondFilter." & ManagerProcedureListDataTable)
    End Sub

    Protected Overrides ReadOnly Property CurrentFilter() As NamedCustomDBFilter
        Get
            Return AMAState?.ContentView?.ContentViewState?.CurrentFilter.Second
        End Get
    End Property

End Class
End Namespace
