' Paints every budget grid cell as text, choosing alignment and indent by field name. Total-row
' names and the three expense amounts are right-aligned, while descriptions and all other fields
' are left-aligned.
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class BudgetCellViewer
    Inherits ViewRowBase
    Public Const FirstColumnIndent As Integer = 12

    Protected Overrides Sub Paint(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell)
        ' Only first-column cells get the FirstColumnIndent of 12; other cells start at 0.
        Dim indent = CInt(IIf(IsFirst(cell), FirstColumnIndent, 0))

        ' First throws if the row has no "_is_total" cell, and that cell's value decides whether a
        ' name is a total.
        If (cell.FieldName = "_name") AndAlso (cell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell)().First(Function(c) c.FieldName = "_is_total").Value) Then
            PaintString(e, cell, indent, Xceed.Grid.HorizontalAlignment.Right)
        ElseIf cell.FieldName = "total_expense" _
               OrElse cell.FieldName = "real_expense" _
               OrElse cell.FieldName = "projected_expense" Then

            PaintString(e, cell, indent, Xceed.Grid.HorizontalAlignment.Right)
        ElseIf cell.FieldName = "description" Then
            ' Descriptions always use a fixed indent of 5, replacing the value computed above.
            indent = 5
            PaintString(e, cell, indent, Xceed.Grid.HorizontalAlignment.Left)
        Else
            PaintString(e, cell, indent, Xceed.Grid.HorizontalAlignment.Left)
        End If
    End Sub
End Class
End Namespace
