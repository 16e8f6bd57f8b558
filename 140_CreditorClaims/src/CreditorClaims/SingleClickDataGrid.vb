' DataGrid that turns a single left click on a cell into a whole-row selection and ignores the
' mouse over row-resize borders. A qualifying click is redirected by sending synthetic button
' messages to the grid's own window.
Imports OBVEVO.Common

Namespace CreditorClaims

    Public Class SingleClickDataGrid
        Inherits DataGrid

        Public Sub New()
            MyBase.New()

        End Sub

        Public SingleClickEdit As Boolean = True

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim hti As HitTestInfo = HitTest(New Point(e.X, e.Y))
            If hti.Type <> DataGrid.HitTestType.RowResize Then
                MyBase.OnMouseMove(e)
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim hti As HitTestInfo = HitTest(New Point(e.X, e.Y))
            If hti.Type <> DataGrid.HitTestType.RowResize Then
                If (e.Button = MouseButtons.Left AndAlso e.Clicks = 1 AndAlso _
                hti.Column >= 0 AndAlso _
                hti.Row >= 0 AndAlso SingleClickEdit) Then
                    OnClickForSelectRow(hti.Row)
                    Return
                End If
                MyBase.OnMouseDown(e)
            End If
        End Sub

        Private Sub OnClickForSelectRow(ByVal nRow As Integer)
            If nRow < 0 Then
                Exit Sub
            End If
            Dim rc As Rectangle = GetCellBounds(nRow, 0)
            ' The fake click lands 2 px left of the first cell, in the row header, so the grid
            ' selects the whole row. Because that point is outside column 0, the OnMouseDown it
            ' triggers fails the Column >= 0 test and goes to the base grid instead of looping.
            Dim param As Integer = WinAPI.MakeLong(rc.Left - 2, rc.Top + 2)
            Dim wParam As Integer = 1
            ' wParam values 1, 8 and 4 are the Win32 MK_LBUTTON, MK_CONTROL and MK_SHIFT flags, so
            ' Ctrl-click and Shift-click multi-row selection still work.
            If (Control.ModifierKeys And Keys.Control) <> 0 Then
                wParam = wParam + 8
            End If
            If (Control.ModifierKeys And Keys.Shift) <> 0 Then
                wParam = wParam + 4
            End If

            ' WM_LBUTTONDOWN
            WinAPI.SendMessage(Me.Handle, 513, wParam, param)
            ' WM_LBUTTONUP
            WinAPI.SendMessage(Me.Handle, 514, wParam, param)
            Return
        End Sub

    End Class

End Namespace
