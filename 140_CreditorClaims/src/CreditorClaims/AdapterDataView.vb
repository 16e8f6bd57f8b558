' A grid view state whose DataSource calls GetTable on Adapter each time it is read. Subclasses
' supply the adapter by overriding Adapter.
Namespace CreditorClaims
    ''' <summary>
    ''' Состояние представления, получающее данные из адаптера
    ''' </summary>
    Public Class AdapterDataView
        Inherits GridViewState

        Protected Sub New(ByVal mainView As OBVEVO.UIBase.IView)
            MyBase.New(mainView)
        End Sub

        Public Overrides ReadOnly Property DataSource As DataTable
            Get
                Return Adapter.GetTable()
            End Get
        End Property

        ''' <summary>
        ''' The base returns Nothing and DataSource dereferences it, so every subclass that is shown
        ''' must override this.
        ''' </summary>
        Public Overridable ReadOnly Property Adapter As GARTARO.Data.CS.BaseAdapter
            Get
                Return Nothing
            End Get

        End Property

    End Class
End Namespace
