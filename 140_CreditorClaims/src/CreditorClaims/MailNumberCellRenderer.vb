Imports OBVEVO.UIBase

Namespace CreditorClaims

''' <summary>
''' Отрисовка номера входящего письма
''' </summary>
Public Class MailNumberCellRenderer
    Inherits ViewRowBase

    Public Overrides Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell) As Boolean
        Dim gridRow As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        ' Paints mail_number from the underlying MailInRow, not the cell value. The row is taken
        ' from the grid row's source object, so grid sorting, grouping and filtering do not matter.
        Dim row As OBVEVO.Data.MailDS.MailInRow = CType(CType(gridRow.SourceObject, DataRowView).Row, OBVEVO.Data.MailDS.MailInRow)
        Paint(e, cell, row.mail_number)
        Return True
    End Function

End Class
End Namespace
