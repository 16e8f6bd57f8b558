' Paints every cell of the budget grid through one custom viewer. The list control gives each
' column its own BudgetCellViewer, and the viewer picks the alignment and left padding by field
' name before handing the drawing to PaintString.
Imports Xceed.Grid
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class BudgetCellViewer
    Inherits ViewRowBase

    Public Const FirstCellIndent As Integer = 12

    Protected Overrides Sub Paint(e As GridPaintEventArgs, cell As Cell)
        ' The first cell of a row, as IsFirst decides, is indented by FirstCellIndent (12), and
        ' every other cell starts with no padding.
        Dim leftPadding = CInt(IIf(IsFirst(cell), FirstCellIndent, 0))

        If cell.FieldName = "_name" Then
            ' Name cells look up the "_is_total" cell in the same row, so total rows show their
            ' name right-aligned. First throws if the row has no such field, and CBool needs a
            ' value it can convert.
            If CBool(cell.ParentRow.Cells.Cast(Of Cell).First(Function(c) c.FieldName = "_is_total").Value) Then
                PaintString(e, cell, leftPadding, Xceed.Grid.HorizontalAlignment.Right, 0, False, "")
                Return
            End If
        End If

        If cell.FieldName = "total_expense" OrElse cell.FieldName = "real_expense" OrElse cell.FieldName = "projected_expense" Then
            PaintString(e, cell, leftPadding, Xceed.Grid.HorizontalAlignment.Right, 0, False, "")
            Return
        End If

        If cell.FieldName = "description" Then
            ' Description cells drop the first-cell indent and always use a padding of 5.
            leftPadding = 5
            PaintString(e, cell, leftPadding, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
            Return
        End If

        PaintString(e, cell, leftPadding, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
    End Sub
End Class

Public Class BudgetListControl
    Inherits BaseXceedListControl

    Protected Overrides Sub SetCellViewers()
        For Each c As Column In Grid.Columns
            c.CellViewer = New BudgetCellViewer()
        Next
    End Sub
End Class

End Namespace
