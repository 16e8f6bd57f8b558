' Provides a checkbox column that can never be edited and that shows the grid's current row with
' the same light gray background and dark red text used by FormattedTextColumn.
Imports System.Windows.Forms

Imports System.ComponentModel
Imports System.Drawing
Imports OBVEVO.Data

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Колонка-флажок только для чтения с подсветкой текущей строки
    ''' </summary>
    Public Class SelectionBoolColumn
        Inherits DataGridBoolColumn

        ''' <summary>
        ''' Every edit attempt is aborted, whatever readOnly is passed, so the checkbox value never
        ''' changes from the grid.
        ''' </summary>
        Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, _
                ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, _
                ByVal [readOnly] As Boolean, ByVal instantText As String, _
                ByVal cellIsVisible As Boolean)

            ' При редактировании отменяем Edit
            ' это не лучшее решение, но это единственный
            ' способ предотвратить редактирование в этой
            ' упрощенной модели
            Abort(rowNum)

        End Sub

        Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
            ByVal bounds As System.Drawing.Rectangle, _
            ByVal source As System.Windows.Forms.CurrencyManager, _
            ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, _
            ByVal foreBrush As System.Drawing.Brush, _
            ByVal alignToRight As Boolean)
            ' The current row is the one whose index equals the CurrencyManager's Position; other
            ' rows keep the brushes the grid supplied.
            Try
                If source.Position = rowNum Then
                    backBrush = Brushes2.LightGrayBrush
                    foreBrush = Brushes2.DarkRedBrush
                End If
            Finally
                ' Placed in Finally so the cell is still drawn by the base class even if reading
                ' Position throws.
                MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            End Try
        End Sub

    End Class
End Namespace
