' A grid view state whose DataSource is whatever table Adapter returns. A subclass must override
' Adapter, because the base returns Nothing and reading DataSource would then fail.
Imports GARTARO.Data.CS
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class DataSourceView
    Inherits GridViewState

    Protected Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

#Region "PropertysOverrides"

    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Return Adapter.GetTable()
        End Get
    End Property
#End Region

    Public Overridable ReadOnly Property Adapter() As BaseAdapter
        Get
            Return Nothing
        End Get
    End Property

End Class
End Namespace
