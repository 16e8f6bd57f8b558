' Gives every column of the budget grid a BudgetCellViewer, so all cells paint through it.
Namespace CreditorClaims
Public Class BudgetGridControl
    Inherits OBVEVO.UIBase.BaseXceedListControl

    Protected Overrides Sub SetCellViewers()
        For Each col As Xceed.Grid.Column In Grid.Columns
            col.CellViewer = New BudgetCellViewer
        Next
    End Sub

End Class
End Namespace
