Imports System.ComponentModel

''' <summary>
''' A small calendar button placed right of a date field: a click opens a month calendar under the
''' field, and the date chosen there is written into the field in the picker's DateFormat.
''' </summary>
Public Class DatePicker
    Inherits UserControl

    Private _popup As Form

    ''' <summary>Raised with the chosen date's text; a handler that writes it itself sets changed.</summary>
    Public Event InsertDate(text As String, ByRef changed As Boolean)

    Public Sub New()
        Size = New Size(16, 16)
        SetStyle(ControlStyles.Selectable, False)
        Cursor = Cursors.Hand
    End Sub

    <DefaultValue(Util.DateFormat.Short)>
    Public Property DateFormat As Util.DateFormat = Util.DateFormat.Short

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim r As New Rectangle(1, 2, Width - 3, Height - 4)
        e.Graphics.FillRectangle(Brushes.White, r)
        e.Graphics.FillRectangle(Brushes.SteelBlue, r.X, r.Y, r.Width, Math.Max(r.Height \ 4, 2))
        e.Graphics.DrawRectangle(Pens.DimGray, r)
    End Sub

    ''' <summary>The field is the control one picker-width left of the picker, at half its height.</summary>
    Private Function FindTargetControl() As Control
        Dim host As Control = If(Parent, CType(FindForm(), Control))
        If host Is Nothing Then Return Nothing
        Dim screenPoint As Point = PointToScreen(New Point(-Width, Height \ 2))
        Return host.GetChildAtPoint(host.PointToClient(screenPoint))
    End Function

    Private Shared Function IsReadOnly(ctl As Control) As Boolean
        Return Not ctl.Enabled OrElse (TypeOf ctl Is TextBoxBase AndAlso CType(ctl, TextBoxBase).ReadOnly)
    End Function

    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
        If _popup IsNot Nothing Then
            _popup.Close()
            Return
        End If
        Dim target As Control = FindTargetControl()
        If target Is Nothing OrElse IsReadOnly(target) Then Return
        Dim calendar As New MonthCalendar With {.MaxSelectionCount = 1}
        If Util.IsDateString(target.Text, DateFormat) Then calendar.SetDate(Util.ParseDate(target.Text, DateFormat))
        _popup = New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual,
                                .Location = target.PointToScreen(New Point(0, target.Height))}
        _popup.Controls.Add(calendar)
        _popup.ClientSize = calendar.Size
        AddHandler calendar.DateSelected, Sub(s, args)
                                              Dim changed As Boolean
                                              RaiseEvent InsertDate(Util.GetDate(args.Start, DateFormat), changed)
                                              If Not changed Then target.Text = Util.GetDate(args.Start, DateFormat)
                                              _popup.Close()
                                          End Sub
        AddHandler calendar.KeyDown, Sub(s, args)
                                         If args.KeyCode = Keys.Escape Then _popup.Close()
                                     End Sub
        AddHandler _popup.Deactivate, Sub(s, args) _popup.Close()
        AddHandler _popup.FormClosed, Sub(s, args)
                                          _popup = Nothing
                                          If target.CanFocus Then target.Focus()
                                      End Sub
        _popup.Show(FindForm())
    End Sub
End Class

''' <summary>
''' A link reading PrefixText + the date in DateFormat + PostfixText; a click on it opens a month
''' calendar, and the date chosen there becomes DateTimeVal and the link's text.
''' </summary>
Public Class LinkDatePicker
    Inherits LinkLabel

    Private _dateTimeVal As Date
    Private _dateFormat As String = "dd.MM.yyyy"
    Private _prefixText As String = ""
    Private _postfixText As String = ""

    Public Property DateTimeVal As Date
        Get
            Return _dateTimeVal
        End Get
        Set(value As Date)
            _dateTimeVal = value
            UpdateText()
        End Set
    End Property

    Public Property DateFormat As String
        Get
            Return _dateFormat
        End Get
        Set(value As String)
            _dateFormat = value
            UpdateText()
        End Set
    End Property

    Public Property PrefixText As String
        Get
            Return _prefixText
        End Get
        Set(value As String)
            _prefixText = If(value, "")
            UpdateText()
        End Set
    End Property

    Public Property PostfixText As String
        Get
            Return _postfixText
        End Get
        Set(value As String)
            _postfixText = If(value, "")
            UpdateText()
        End Set
    End Property

    Private Sub UpdateText()
        Dim dateText As String = _dateTimeVal.ToString(_dateFormat)
        Text = _prefixText & dateText & _postfixText
        LinkArea = New LinkArea(_prefixText.Length, dateText.Length)
    End Sub

    Protected Overrides Sub OnLinkClicked(e As LinkLabelLinkClickedEventArgs)
        MyBase.OnLinkClicked(e)
        Dim calendar As New MonthCalendar With {.MaxSelectionCount = 1}
        If _dateTimeVal >= calendar.MinDate AndAlso _dateTimeVal <= calendar.MaxDate Then calendar.SetDate(_dateTimeVal)
        Dim popup As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual,
                                    .Location = PointToScreen(New Point(0, Height))}
        popup.Controls.Add(calendar)
        popup.ClientSize = calendar.Size
        AddHandler calendar.DateSelected, Sub(s, args)
                                              popup.Close()
                                              DateTimeVal = args.Start
                                          End Sub
        AddHandler calendar.KeyDown, Sub(s, args)
                                         If args.KeyCode = Keys.Escape Then popup.Close()
                                     End Sub
        AddHandler popup.Deactivate, Sub(s, args) popup.Close()
        popup.Show(FindForm())
    End Sub
End Class

''' <summary>A text box for a sum: on leaving it a sum it holds is rewritten as 1 234,50.</summary>
Public Class CurrencyTextBox
    Inherits TextBox

    Protected Overrides Sub OnLeave(e As EventArgs)
        If Not String.IsNullOrWhiteSpace(Text) AndAlso Validation.ValidationContext.IsSum(Text) Then Text = Util.FormatCurrency(Util.ParseCurrency(Text))
        MyBase.OnLeave(e)
    End Sub

    Protected Overrides Sub OnEnter(e As EventArgs)
        MyBase.OnEnter(e)
        SelectAll()
    End Sub
End Class

''' <summary>A mark beside a field: red with the message as its tooltip while the field is wrong, green once it is right.</summary>
Public Class PointValidate
    Inherits UserControl

    Private ReadOnly _mark As New Label With {.Text = "●", .ForeColor = Color.Red, .AutoSize = False, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly _tips As New ToolTip()

    ''' <summary>The text shown while the mark is red; read when ControlValidate(False) runs.</summary>
    Public Property ValidMessage As String = ""

    Public Sub New()
        Size = New Size(11, 14)
        Controls.Add(_mark)
    End Sub

    Public Sub ControlValidate(isValid As Boolean)
        If isValid Then
            _mark.ForeColor = Color.LimeGreen
            _tips.RemoveAll()
        Else
            _mark.ForeColor = Color.Red
            _tips.SetToolTip(_mark, ValidMessage)
        End If
    End Sub
End Class
