' Provides a DataGrid where one left click on any data cell is redirected to the start of that
' row. The grid does this by sending itself a synthetic press and release at that spot. Mouse
' moves and presses over row-resize zones are swallowed, so rows cannot be resized by dragging.
' The SingleClickEdit field switches the redirection on or off.
Imports System.Windows.Forms
Imports System.Drawing
Imports OBVEVO.Common


Namespace ManagerProcedureForms

    ''' <summary>
    ''' Грид, выделяющий строку одним щелчком мыши
    ''' </summary>
    Public Class SingleClickEditGrid
        Inherits DataGrid

#Region " Public Fields "

        ''' <summary>
        ''' When False, clicks fall through to the standard DataGrid handling.
        ''' </summary>
        Public SingleClickEdit As Boolean = True

#End Region

#Region " Mouse Events "

        ''' <summary>
        ''' Переопределение события перемещения мыши
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim ht As DataGrid.HitTestInfo
            ht = HitTest(New Point(e.X, e.Y))
            ' Skipping the base handler here suppresses the resize cursor and dragging over row
            ' borders.
            If ht.Type <> DataGrid.HitTestType.RowResize Then
                MyBase.OnMouseMove(e)
            End If
        End Sub

        ''' <summary>
        ''' Реализация выделения строки при нажатии на кнопку мыши
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim ht As DataGrid.HitTestInfo
            ht = HitTest(New Point(e.X, e.Y))
            ' Presses on a row-resize zone get no handling at all, not even the base one.
            If ht.Type <> DataGrid.HitTestType.RowResize Then
                ' Only a single left click inside a data cell is redirected. Double clicks, other
                ' buttons, header areas (index -1) or a cleared SingleClickEdit all go to the base
                ' handler.
                If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 AndAlso ht.Column >= 0 AndAlso ht.Row >= 0 AndAlso _
                  SingleClickEdit Then
                    ' находим начальный элемент строки
                    SendMouseEvent(ht.Row)
                Else
                    MyBase.OnMouseDown(e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Эмулируем щелчок мыши в начале строки
        ''' </summary>
        ''' <param name="rowNumber"></param>
        Private Sub SendMouseEvent(ByVal rowNumber As Integer)
            If rowNumber >= 0 Then
                ' Position is 2 pixels left of column 0's left edge and 2 below its top.
                ' WinAPI.MakeLong packs it into the message's position argument.
                Dim rec As Rectangle = GetCellBounds(rowNumber, 0)
                Dim lpos As Integer = WinAPI.MakeLong(rec.Left - 2, rec.Top + 2)

                Dim Flag As Integer = 1
                ' Held Ctrl and Shift keys are added as extra bits to the flag word, so the
                ' emulated click keeps the user's modifier state.
                If (Control.ModifierKeys And Keys.Control) <> 0 Then
                    Flag += &H8
                End If
                If (Control.ModifierKeys And Keys.Shift) <> 0 Then
                    Flag += &H4
                End If

                ' A press followed by a release, both sent synchronously to this grid's own
                ' window, make up the emulated click.
                WinAPI.SendMessage(Me.Handle, &H201, Flag, lpos)
                WinAPI.SendMessage(Me.Handle, &H202, Flag, lpos)
            End If
        End Sub

#End Region

    End Class

End Namespace
