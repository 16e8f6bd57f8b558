' Keeps the grid row being edited in the budget settings view and resolves it to its typed dataset
' row.
Namespace CreditorClaims
Public Class BudgetExpenseState
    Inherits OBVEVO.UIBase.BaseState

    Public ReadOnly Property ParentControl As BudgetSettingsControl
        Get
            Return View
        End Get
    End Property

    Public Property CurrentRow As Xceed.Grid.DataRow


    Public ReadOnly Property CurrentExpense As OBVEVO.Data.BudgetSettingsDS.BudgetSettingsRow
        Get
            ' The grid's data source must be the BudgetSettings table, and grid row indexes must
            ' line up with table indexes.
            Dim tbl = CType(CurrentRow.GridControl.DataSource, OBVEVO.Data.BudgetSettingsDS.BudgetSettingsDataTable)
            Return tbl(CurrentRow.Index)
        End Get
    End Property

    Public Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

End Class
End Namespace
