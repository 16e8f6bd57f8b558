' Provides a date-stepping control whose current date stays clamped between DateFirst and DateLast
' and is shown in the linkCurrentDate label. Each navigation link first raises its own click
' event; a subscriber that sets Handled replaces the default step, and otherwise the control moves
' by a day or a month, or jumps to a bound. Every change goes through the CurrentDate setter,
' which clamps the value, refreshes the label, re-enables the links and raises CurrentDateChanged.
' Clicking the date label only raises ToDateClick, while edits to its text are clamped and fed
' back into CurrentDate.
Imports OBVEVO.Common

Namespace CreditorClaims

Public Class BalanceDatePicker

    ''' <summary>
    ''' These limits guard the date arithmetic, since AddDays or AddMonths past Date.MinValue or
    ''' Date.MaxValue throws ArgumentOutOfRangeException; at or beyond them the handlers jump
    ''' straight to the bound.
    ''' </summary>
    Private ReadOnly minForPrevDay As Date = Date.MinValue.Date.AddDays(1)
    Private ReadOnly minForPrevMonth As Date = Date.MinValue.Date.AddMonths(1)

    Private ReadOnly maxForNextDay As Date = Date.MaxValue.Date.AddDays(-1)
    Private ReadOnly maxForNextMonth As Date = Date.MaxValue.Date.AddMonths(-1)

    ''' <summary>
    ''' The defaults span the whole Date range, so a new control has no effective limits and starts
    ''' on today.
    ''' </summary>
    Private _dateFirst As Date = Date.MinValue.Date
    Private _dateLast As Date = Date.MaxValue.Date
    Private _currentDate As Date = Date.Now.Date

    Public Property DateFirst() As Date
        Get
            Return _dateFirst.Date
        End Get
        Set(ByVal value As Date)
            ' DateLast is pushed up before CurrentDate is touched, so the clamp in the CurrentDate
            ' setter sees a valid range; e.g. first 10 Jan, last 5 Jan, current 1 Jan moves both
            ' last and current to 10 Jan.
            _dateFirst = value.Date
            If _dateFirst > _dateLast Then _dateLast = _dateFirst
            If DateFirst > _currentDate.Date Then
                CurrentDate = DateFirst
            End If
            UpdateLinks()
        End Set
    End Property

    Public Property DateLast() As Date
        Get
            Return _dateLast.Date
        End Get
        Set(ByVal value As Date)
            ' This mirrors DateFirst: DateFirst is pulled down first, then a current date past the
            ' new end is moved back through the setter.
            _dateLast = value.Date
            If _dateLast < _dateFirst Then _dateFirst = _dateLast
            If DateLast < _currentDate.Date Then
                CurrentDate = DateLast
            End If
            UpdateLinks()
        End Set
    End Property

    Public Property CurrentDate() As Date
        Get
            Return _currentDate.Date
        End Get
        Set(p As Date)
            ' An unchanged value only re-syncs the label, without UpdateLinks or
            ' CurrentDateChanged, which also stops the round trip through
            ' linkCurrentDate_TextChanged.
            If _currentDate = p Then
                linkCurrentDate.DateTimeVal = _currentDate
            Else
                _currentDate = p
                ' The date parts are clamped in this order, and because DateFirst never exceeds
                ' DateLast the result always lies inside the range.
                If _currentDate.Date < DateFirst Then _currentDate = DateFirst
                If _currentDate.Date > DateLast Then _currentDate = DateLast
                linkCurrentDate.DateTimeVal = _currentDate
                UpdateLinks()
                OnCurrentDateChanged()
            End If
        End Set
    End Property

    Public Property ToFirstTooltipText() As String
        Get
            Return tooltip1.GetToolTip(linkFirst)
        End Get
        Set(ByVal value As String)
            tooltip1.SetToolTip(linkFirst, value)
        End Set
    End Property

    Public Property ToLastTooltipText() As String
        Get
            Return tooltip1.GetToolTip(linkLast)
        End Get
        Set(ByVal value As String)
            tooltip1.SetToolTip(linkLast, value)
        End Set
    End Property

    Private Sub ValidateDate(ByVal value As Date)
        If value.Date < _dateFirst.Date Then
            Throw New ArgumentException("Заданная дата не может быть меньше даты начала периода")
        End If
    End Sub


    Public Event ToFirstDayClick As EventHandler(Of SummaryEventArgs)
    Public Event PreviousMonthClick As EventHandler(Of SummaryEventArgs)
    Public Event PreviousDayClick As EventHandler(Of SummaryEventArgs)
    Public Event NextDayClick As EventHandler(Of SummaryEventArgs)
    Public Event NextMonthClick As EventHandler(Of SummaryEventArgs)
    Public Event ToLastDayClick As EventHandler(Of SummaryEventArgs)

    Public Event ToDateClick As Action
    Public Event CurrentDateChanged As EventHandler(Of EventArgs)

    Private Sub OnCurrentDateChanged()
        RaiseEvent CurrentDateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The caller passes the event's backing delegate; False when nobody subscribes, otherwise
    ''' whatever Handled holds after all subscribers have run on the shared args.
    ''' </summary>
    Private Function RaiseClick(ByVal handler As EventHandler(Of SummaryEventArgs)) As Boolean
        If handler IsNot Nothing Then
            Dim args As New SummaryEventArgs
            handler(Me, args)
            Return args.Handled
        End If
        Return False
    End Function

    ''' <summary>
    ''' The backward links work only while strictly after DateFirst, and the forward links only
    ''' while strictly before DateLast.
    ''' </summary>
    Private Sub UpdateLinks()
        linkPrevDay.Enabled = CurrentDate > DateFirst
        linkPrevMonth.Enabled = CurrentDate > DateFirst
        linkFirst.Enabled = CurrentDate > DateFirst
        linkNextDay.Enabled = CurrentDate < DateLast
        linkNextMonth.Enabled = CurrentDate < DateLast
        linkLast.Enabled = CurrentDate < DateLast
    End Sub

    Private Sub linkNextDay_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkNextDay.LinkClicked

        If Not RaiseClick(NextDayClickEvent) Then
            Try
                ' Steps one day without passing DateLast; e.g. 30 Jan with DateLast 15 Feb gives
                ' 31 Jan, while 14 Feb lands on 15 Feb. Range errors from the arithmetic are
                ' swallowed and leave the date unchanged.
                If CurrentDate < maxForNextDay Then
                    If CurrentDate.AddDays(1) < DateLast Then
                        CurrentDate = CurrentDate.AddDays(1)
                    Else
                        CurrentDate = DateLast
                    End If
                Else
                    CurrentDate = DateLast
                End If
            Catch ex As ArgumentOutOfRangeException
            End Try
        End If
    End Sub

    Private Sub linkNextMonth_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkNextMonth.LinkClicked
        If Not RaiseClick(NextMonthClickEvent) Then
            Try
                If CurrentDate < maxForNextMonth Then
                    ' AddMonths moves to the month's last day when needed; e.g. 31 Jan 2023 gives
                    ' 28 Feb, and with DateLast 20 Feb the date stops at 20 Feb instead.
                    If CurrentDate.AddMonths(1) < DateLast Then
                        CurrentDate = CurrentDate.AddMonths(1)
                    Else
                        CurrentDate = DateLast
                    End If
                Else
                    CurrentDate = DateLast
                End If
            Catch ex As ArgumentOutOfRangeException
            End Try
        End If
    End Sub

    Private Sub linkLast_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkLast.LinkClicked
        If Not RaiseClick(ToLastDayClickEvent) Then
            CurrentDate = DateLast
        End If
    End Sub

    Private Sub linkPrevDay_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPrevDay.LinkClicked
        If Not RaiseClick(PreviousDayClickEvent) Then
            Try
                If CurrentDate > minForPrevDay Then
                    ' The backward step mirrors the next-day handler, stopping on DateFirst
                    ' instead of going below it.
                    If CurrentDate.AddDays(-1) > DateFirst Then
                        CurrentDate = CurrentDate.AddDays(-1)
                    Else
                        CurrentDate = DateFirst
                    End If
                Else
                    CurrentDate = DateFirst
                End If
            Catch ex As ArgumentOutOfRangeException
            End Try
        End If
    End Sub

    Private Sub linkPrevMonth_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPrevMonth.LinkClicked
        If Not RaiseClick(PreviousMonthClickEvent) Then
            Try
                If CurrentDate > minForPrevMonth Then
                    ' The month step back also stops on DateFirst; e.g. 31 Mar 2023 with DateFirst
                    ' 1 Mar becomes 28 Feb, which is below the bound, so it lands on 1 Mar.
                    If CurrentDate.AddMonths(-1) > DateFirst Then
                        CurrentDate = CurrentDate.AddMonths(-1)
                    Else
                        CurrentDate = DateFirst
                    End If
                Else
                    CurrentDate = DateFirst
                End If
            Catch ex As ArgumentOutOfRangeException
            End Try
        End If
    End Sub

    Private Sub linkFirst_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkFirst.LinkClicked
        If Not RaiseClick(ToFirstDayClickEvent) Then
            CurrentDate = DateFirst
        End If
    End Sub

    ''' <summary>
    ''' This handler does not change the date itself; it leaves any date selection to ToDateClick
    ''' subscribers.
    ''' </summary>
    Private Sub linkCurrentDate_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkCurrentDate.LinkClicked
        RaiseEvent ToDateClick()
    End Sub

    ''' <summary>
    ''' The label's value is clamped to the stored bounds first, so CurrentDate always receives a
    ''' date inside the range.
    ''' </summary>
    Private Sub linkCurrentDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If linkCurrentDate.DateTimeVal > _dateLast Then
            linkCurrentDate.DateTimeVal = _dateLast
        End If
        If linkCurrentDate.DateTimeVal < _dateFirst Then
            linkCurrentDate.DateTimeVal = _dateFirst
        End If
        CurrentDate = linkCurrentDate.DateTimeVal
    End Sub

    ''' <summary>
    ''' The TextChanged handler is attached only after the initial DateTimeVal is set, so that first
    ''' assignment is not routed back into CurrentDate.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        linkCurrentDate.PrefixText = "на "
        linkCurrentDate.DateTimeVal = _currentDate
        AddHandler linkCurrentDate.TextChanged, AddressOf linkCurrentDate_TextChanged
    End Sub
End Class
End Namespace
