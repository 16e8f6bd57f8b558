' Shows a month calendar for picking one date. The caller may preset _selectedDate, which is shown
' on load and overwritten by each selection. A quick double left-click closes the form with OK and
' Escape closes it with Cancel. Losing focus also closes it unless the form was built with pRemain
' True.
Option Strict Off
Option Explicit On 

Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class CalendarForm
    Public _selectedDate As Date = Date.Now.Date
    Private fRemain As Boolean = False
    ''' <summary>
    ''' Time of the last left click that opened a double-click window. MinValue makes the first
    ''' click always open a new window.
    ''' </summary>
    Private fLTime As Date = Date.MinValue

    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Sub New(ByVal pRemain As Boolean)
        Me.New()
        fRemain = pRemain
    End Sub

    Private Sub ForDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If Not fRemain Then Me.Close()
    End Sub

    Private Sub FromkeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(27) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub CalendarForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlCalendar.Resize
        ' The form is kept 2 pixels larger than the calendar in each direction and recentred
        ' whenever the calendar changes size.
        Me.Width = Me.ctlCalendar.Width + 2
        Me.Height = Me.ctlCalendar.Height + 2
        CenterToScreen()
    End Sub

    Private Sub CalendarForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ctlCalendar.SetDate(Me._selectedDate)
    End Sub

    Private Sub DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles ctlCalendar.DateSelected
        ' e.End is the last day of the selected range, so a dragged range keeps only its final
        ' date.
        Me._selectedDate = e.End
    End Sub

    Private Sub ctlCalendar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlCalendar.MouseDown
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
        ' 2000000 ticks is 0.2 s at 100 ns per tick. A click 0.15 s after the last one closes with
        ' OK, while one 0.3 s later only restarts the window.
        If fLTime.Ticks + 2000000 < Date.Now.Ticks Then
            fLTime = Date.Now
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class
End Namespace
