' A modal date picker. The calendar's DateSelected event writes the chosen day into _selectedDate.
' A second left click within 0.2 s of the first closes the form with OK, and Escape closes it with
' Cancel. Losing focus also closes it, unless the Boolean constructor asked it to stay open.
' Callers read _selectedDate once the form has closed.
Option Strict On
Namespace CreditorClaims
Public Class CalendarPopup
    Public _selectedDate As Date = Date.Now.Date
    Private _stayOpenOnDeactivate As Boolean = False
    ''' <summary>
    ''' Starting at Date.MinValue means the first left click always counts as a first click and
    ''' never as a double click.
    ''' </summary>
    Private _lastClickTime As Date = Date.MinValue

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

    End Sub

    ' Конструктор
    Public Sub New(ByVal stayOpenOnDeactivate As Boolean)
        Me.New()
        _stayOpenOnDeactivate = stayOpenOnDeactivate
    End Sub

    ''' <summary>
    ''' This closes without setting DialogResult, so the caller never sees OK when the user clicks
    ''' away.
    ''' </summary>
    Private Sub CalendarForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If Not _stayOpenOnDeactivate Then Me.Close()
    End Sub

    Private Sub KeyEsc(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The form is kept 2 pixels larger than the calendar in each direction and re-centred whenever
    ''' the calendar changes size.
    ''' </summary>
    Private Sub ctlCalendar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlCalendar.Resize
        Me.Width = ctlCalendar.Width + 2
        Me.Height = ctlCalendar.Height + 2
        Me.CenterToScreen()
    End Sub

    Private Sub CalendarForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The calendar opens on today's date, unless the caller has set _selectedDate before the
        ' form loads.
        ctlCalendar.SetDate(_selectedDate)
    End Sub

    Private Sub ctlCalendar_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles ctlCalendar.DateSelected
        ' e.End keeps the last day when a range is selected; for a single day, Start and End are
        ' equal.
        _selectedDate = e.End
    End Sub

    Private Sub ctlCalendar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlCalendar.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A tick is 100 ns, so 2,000,000 ticks is 0.2 s. A click more than 0.2 s after the
            ' stored time becomes the new first click; a faster click closes the form with OK.
            If _lastClickTime.Ticks + 2000000.0 < Date.Now.Ticks Then
                _lastClickTime = Date.Now
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub
End Class
End Namespace
