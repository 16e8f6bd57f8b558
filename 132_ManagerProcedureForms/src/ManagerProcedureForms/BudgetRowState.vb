' Holds the grid row that a budget settings view is working on and maps it back to its typed data
' row in the grid's data source.
Imports OBVEVO.UIBase
Namespace ManagerProcedureForms
Public Class BudgetRowState
    Inherits BaseState

    ReadOnly Property ParentControl() As BudgetSettingsView
        Get
            Return DirectCast(View, BudgetSettingsView)
        End Get
    End Property

    Private _currentRow As Xceed.Grid.DataRow
    Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return _currentRow
        End Get
        Set(value As Xceed.Grid.DataRow)
            _currentRow = value
        End Set
    End Property

    ReadOnly Property CurrentExpense() As OBVEVO.Data.BudgetSettingsDS.BudgetSettingsRow
        Get
            ' Indexes the grid's data source table by the grid row's Index, so it relies on grid
            ' rows keeping the table's order. CurrentRow must be set first, or this access fails.
            Return CType(CurrentRow.GridControl.DataSource, OBVEVO.Data.BudgetSettingsDS.BudgetSettingsDataTable).Item(CurrentRow.Index)
        End Get
    End Property

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub
End Class

End Namespace
