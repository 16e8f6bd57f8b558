Imports System.Collections
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Validation

    ''' <summary>
    ''' One check of a form's input fields. Each check marks a wrong field with the error colour and
    ''' a tooltip and keeps it in a list; Validated is True while the list is empty. A field that
    ''' failed once keeps its error colour for the rest of the pass, so a form makes a new context
    ''' for each pass.
    ''' </summary>
    Public Class ValidationContext
        Public Const EMPTY_MASKED_DATE As String = "  .  ."
        Private Const DateFormatMessage As String = "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ или ДД.ММ.ГГ"
        Private Const NotNumberMessage As String = "Введенное значение не является числом"
        Private Shared ReadOnly DateFormats As String() = {"d.M.yyyy", "d.M.yy"}

        Private ReadOnly _controls As New ArrayList()
        Private ReadOnly _toolTip As ToolTip
        Private ReadOnly _colorBad As Color = GetBadValueColor()

        Public Sub New()
            Me.New(New ToolTip())
        End Sub

        Public Sub New(toolTip As ToolTip)
            _toolTip = toolTip
            _toolTip.RemoveAll()
        End Sub

        Public ReadOnly Property Validated As Boolean
            Get
                Return _controls.Count = 0
            End Get
        End Property

        ''' <summary>The window colour turned slightly red (or, on a dark window colour, redder).</summary>
        Public Shared Function GetBadValueColor() As Color
            Dim color As Color = Color.FromKnownColor(KnownColor.Window)
            If CInt(color.R) + color.G + color.B > 382 Then Return Color.FromArgb(color.R, CInt(color.G * 0.867), CInt(color.B * 0.77))
            Return Color.FromArgb(Math.Min(color.R + 100, 255), color.G, color.B)
        End Function

#Region "Marks"

        Private Sub SetColor(ctl As Control, valid As Boolean)
            If Not ctl.Enabled OrElse (TypeOf ctl Is TextBoxBase AndAlso CType(ctl, TextBoxBase).ReadOnly) Then
                ctl.BackColor = Color.FromKnownColor(KnownColor.Control)
            ElseIf TypeOf ctl Is TextBoxBase OrElse TypeOf ctl Is ListControl Then
                ctl.BackColor = If(valid, Color.FromKnownColor(KnownColor.Window), _colorBad)
            End If
        End Sub

        Public Overridable Sub MarkError(ctl As Control, Optional message As String = Nothing)
            _controls.Add(ctl)
            SetColor(ctl, False)
            _toolTip.SetToolTip(ctl, message)
        End Sub

        ''' <summary>Restores the field's colour unless it already failed in this pass.</summary>
        Public Overridable Sub MarkValid(ctl As Control)
            If Not _controls.Contains(ctl) Then SetColor(ctl, True)
        End Sub

        ''' <summary>Marks the field when the value is wrong (isInvalid True); else leaves it as it is.</summary>
        Public Overridable Sub ValidateIf(ctl As Control, isInvalid As Boolean, message As String)
            If ctl.Enabled AndAlso isInvalid Then MarkError(ctl, message)
        End Sub

#End Region

#Region "Text"

        ''' <summary>The field must hold text (of at least minWidth characters); True when it does.</summary>
        Public Overridable Function ValidateRequired(ctl As Control, Optional minWidth As Integer = -1, Optional allowEmpty As Boolean = False) As Boolean
            If ctl.Text.Trim() = String.Empty OrElse ctl.Text = EMPTY_MASKED_DATE Then
                If allowEmpty Then
                    MarkValid(ctl)
                    Return True
                End If
                MarkError(ctl, "Поле не может быть пустым")
                Return False
            ElseIf minWidth > 0 AndAlso ctl.Text.Length < minWidth Then
                MarkError(ctl, String.Format("Значение слишком мало — минимум {0} символов", minWidth))
                Return False
            End If
            MarkValid(ctl)
            Return True
        End Function

        ''' <summary>A list or combo box must have an item chosen; True when it has.</summary>
        Public Function ValidateListControlSelection(ctl As ListControl) As Boolean
            If ctl.SelectedIndex < 0 Then
                MarkError(ctl, "Нужно выбрать значение из списка")
                Return False
            End If
            MarkValid(ctl)
            Return True
        End Function

        Public Function ValidateRequiredSelected(ctl As ListControl) As Boolean
            Return ValidateListControlSelection(ctl)
        End Function

        ''' <summary>The queue box must show a queue.</summary>
        Public Function ValidateRequiredCmbCurQueue(ctl As Control, Optional minWidth As Integer = -1, Optional allowEmpty As Boolean = False) As Boolean
            If ctl.Text.Trim() = String.Empty Then
                MarkError(ctl, "Нужно выбрать очередь")
                Return False
            End If
            MarkValid(ctl)
            Return True
        End Function

        ''' <summary>An empty field passes; a filled one must match the pattern.</summary>
        Public Overridable Sub ValidateRegEx(ctl As Control, pattern As String, message As String)
            If ctl.Text = String.Empty OrElse Regex.IsMatch(ctl.Text, pattern) Then MarkValid(ctl) Else MarkError(ctl, message)
        End Sub

        Public Function ValidateStringOnly(ctl As Control) As Boolean
            ValidateRegEx(ctl, "^[\p{L}\s\-\.']*$", "Поле может содержать только буквы")
            Return ctl.Text = String.Empty OrElse Regex.IsMatch(ctl.Text, "^[\p{L}\s\-\.']*$")
        End Function

        Public Sub ValidatePostIndex(ctl As Control)
            ValidateRegEx(ctl, "^\d{6}$", "Почтовый индекс должен состоять из 6 цифр")
        End Sub

        Public Sub ValidatePassportSeries(ctl As Control)
            ValidateRegEx(ctl, "^\d{2}\s?\d{2}$", "Серия паспорта должна состоять из 4 цифр")
        End Sub

        Public Sub ValidatePassportNumber(ctl As Control)
            ValidateRegEx(ctl, "^\d{6}$", "Номер паспорта должен состоять из 6 цифр")
        End Sub

        Public Sub ValidateLicschet(ctl As Control)
            ValidateRegEx(ctl, "^\d{20}$", "Номер счета должен состоять из 20 цифр")
        End Sub

#End Region

#Region "Numbers"

        Private Sub MarkRange(ctl As Control, hasMin As Boolean, minText As String, hasMax As Boolean, maxText As String)
            If hasMin AndAlso hasMax Then
                MarkError(ctl, String.Format("Значение поля должно быть между {0} .. {1}", minText, maxText))
            ElseIf hasMin Then
                MarkError(ctl, "Слишком маленькое значение. Значение должно быть больше или равно " & minText)
            Else
                MarkError(ctl, "Слишком большое значение. Значение должно быть меньше или равно " & maxText)
            End If
        End Sub

        Public Overridable Sub ValidateInteger(ctl As Control, Optional minValue As Integer = Integer.MinValue, Optional maxValue As Integer = Integer.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Return
            End If
            Dim value As Integer
            If Not Integer.TryParse(ctl.Text, value) Then
                MarkError(ctl, NotNumberMessage)
            ElseIf (minValue <> Integer.MinValue AndAlso value < minValue) OrElse (maxValue <> Integer.MaxValue AndAlso value > maxValue) Then
                MarkRange(ctl, minValue <> Integer.MinValue, minValue.ToString(), maxValue <> Integer.MaxValue, maxValue.ToString())
            Else
                MarkValid(ctl)
            End If
        End Sub

        Public Overridable Sub ValidateDecimal(ctl As Control, Optional minValue As Decimal = Decimal.MinValue, Optional maxValue As Decimal = Decimal.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Return
            End If
            Dim value As Decimal
            If Not Decimal.TryParse(ctl.Text.Replace("."c, ","c), NumberStyles.Number, CultureInfo.GetCultureInfo("ru-RU"), value) Then
                MarkError(ctl, NotNumberMessage)
            ElseIf (minValue <> Decimal.MinValue AndAlso value < minValue) OrElse (maxValue <> Decimal.MaxValue AndAlso value > maxValue) Then
                MarkRange(ctl, minValue <> Decimal.MinValue, minValue.ToString(), maxValue <> Decimal.MaxValue, maxValue.ToString())
            Else
                MarkValid(ctl)
            End If
        End Sub

        Public Overridable Sub ValidateDouble(ctl As Control, Optional minValue As Double = Double.MinValue, Optional maxValue As Double = Double.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
                Return
            End If
            Dim value As Double
            If Not Double.TryParse(ctl.Text.Replace("."c, ","c), NumberStyles.Float, CultureInfo.GetCultureInfo("ru-RU"), value) Then
                MarkError(ctl, NotNumberMessage)
            ElseIf (minValue <> Double.MinValue AndAlso value < minValue) OrElse (maxValue <> Double.MaxValue AndAlso value > maxValue) Then
                MarkRange(ctl, minValue <> Double.MinValue, minValue.ToString(), maxValue <> Double.MaxValue, maxValue.ToString())
            Else
                MarkValid(ctl)
            End If
        End Sub

        Public Overridable Sub ValidatePercent(ctl As Control)
            ValidateRegEx(ctl, "^\d{1,4}(\,\d{1,2})?\%?$", "Введенное число не является процентом")
        End Sub

        ''' <summary>True when the field holds a sum: a number with at most two decimals.</summary>
        Public Shared Function CurrencyIsValid(ctl As Control) As Boolean
            Return Not String.IsNullOrWhiteSpace(ctl.Text) AndAlso IsSum(ctl.Text)
        End Function

        Friend Shared Function IsSum(text As String) As Boolean
            Try
                Dim value As Double = Util.ParseCurrency(text)
                Return Math.Abs(value) <= 999999999999.99 AndAlso Math.Round(value, 2) = value
            Catch ex As FormatException
                Return False
            End Try
        End Function

        ''' <summary>An empty field passes; a filled one must be a sum within the bounds.</summary>
        Public Overridable Sub ValidateCurrency(ctl As Control, Optional minValue As Double = Double.MinValue, Optional maxValue As Double = Double.MaxValue)
            If ctl.Text = String.Empty Then
                MarkValid(ctl)
            ElseIf Not IsSum(ctl.Text) Then
                MarkError(ctl, "Введенное значение не является суммой")
            Else
                Dim value As Double = Util.ParseCurrency(ctl.Text)
                If maxValue < minValue Then
                    MarkError(ctl, "Неверное значение")
                ElseIf (minValue <> Double.MinValue AndAlso value < minValue) OrElse (maxValue <> Double.MaxValue AndAlso value > maxValue) Then
                    MarkRange(ctl, minValue <> Double.MinValue, Util.FormatCurrency(minValue), maxValue <> Double.MaxValue, Util.FormatCurrency(maxValue))
                Else
                    MarkValid(ctl)
                End If
            End If
        End Sub

#End Region

#Region "Dates and times"

        ''' <summary>True when the field (a masked date box as a rule) holds a date.</summary>
        Public Shared Function DateIsValid(ctl As Control, Optional notShort As Boolean = False) As Boolean
            If String.IsNullOrEmpty(ctl.Text) OrElse ctl.Text = EMPTY_MASKED_DATE Then Return False
            Return DateIsValid(ctl.Text, notShort)
        End Function

        ''' <summary>True for a date written d.M.yyyy, or d.M.yy unless notShort.</summary>
        Public Shared Function DateIsValid(text As String, Optional notShort As Boolean = False) As Boolean
            Dim value As Date
            Return Date.TryParseExact(text, If(notShort, {"d.M.yyyy"}, DateFormats), CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        Private Shared Function ReadDate(text As String) As Date
            Return Date.ParseExact(text, DateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None)
        End Function

        ''' <summary>An empty date passes; a filled one must be a date.</summary>
        Public Sub ValidateDate(ctl As Control, Optional notShort As Boolean = False)
            If String.IsNullOrEmpty(ctl.Text) OrElse ctl.Text = EMPTY_MASKED_DATE OrElse DateIsValid(ctl.Text, notShort) Then
                MarkValid(ctl)
            Else
                MarkError(ctl, DateFormatMessage)
            End If
        End Sub

        Public Sub ValidateDateMin(ctl As Control, minDate As Date, Optional message As String = "")
            ValidateDateBound(ctl, Function(d) d < minDate, If(String.IsNullOrEmpty(message), "Дата должна быть позже, чем " & Util.GetDate(minDate, Util.DateFormat.Short), message))
        End Sub

        Public Sub ValidateDateMax(ctl As Control, maxDate As Date, Optional message As String = "")
            ValidateDateBound(ctl, Function(d) d > maxDate, If(String.IsNullOrEmpty(message), "Дата должна быть раньше, чем " & Util.GetDate(maxDate, Util.DateFormat.Short), message))
        End Sub

        Private Sub ValidateDateBound(ctl As Control, outOfBound As Func(Of Date, Boolean), message As String)
            If Not DateIsValid(ctl.Text) Then
                MarkError(ctl, DateFormatMessage)
            ElseIf outOfBound(ReadDate(ctl.Text)) Then
                MarkError(ctl, message)
            Else
                MarkValid(ctl)
            End If
        End Sub

        ''' <summary>When both dates are filled, the start must come before the end.</summary>
        Public Sub ValidateDateRange(startCtl As Control, endCtl As Control, startMessage As String, endMessage As String)
            ValidateOrder(startCtl, endCtl, startMessage, endMessage, AddressOf DateIsValidText, Function(a, b) ReadDate(a) >= ReadDate(b))
        End Sub

        ''' <summary>When both dates are filled, the start must not come after the end.</summary>
        Public Sub ValidateDateRangeGT(startCtl As Control, endCtl As Control, startMessage As String, endMessage As String)
            ValidateOrder(startCtl, endCtl, startMessage, endMessage, AddressOf DateIsValidText, Function(a, b) ReadDate(a) > ReadDate(b))
        End Sub

        Private Shared Function DateIsValidText(text As String) As Boolean
            Return DateIsValid(text)
        End Function

        Private Shared Function TimeIsValid(text As String) As Boolean
            Dim value As Date
            Return Date.TryParseExact(text, {"H:mm", "HH:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        ''' <summary>An empty time passes; a filled one must be hh:mm.</summary>
        Public Sub ValidateTime(ctl As Control)
            Dim text As String = ctl.Text.Trim()
            If text.Replace(":", "").Trim() = String.Empty OrElse TimeIsValid(text) Then MarkValid(ctl) Else MarkError(ctl, "Неправильный формат времени — используйте формат ЧЧ:ММ")
        End Sub

        Public Sub ValidateTimeRange(startCtl As Control, endCtl As Control, startMessage As String, endMessage As String)
            ValidateOrder(startCtl, endCtl, startMessage, endMessage, AddressOf TimeIsValid,
                          Function(a, b) Date.ParseExact(a, {"H:mm", "HH:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None) > Date.ParseExact(b, {"H:mm", "HH:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None))
        End Sub

        Private Sub ValidateOrder(startCtl As Control, endCtl As Control, startMessage As String, endMessage As String, isValid As Func(Of String, Boolean), wrongOrder As Func(Of String, String, Boolean))
            If isValid(startCtl.Text) AndAlso isValid(endCtl.Text) AndAlso wrongOrder(startCtl.Text, endCtl.Text) Then
                MarkError(startCtl, startMessage)
                MarkError(endCtl, endMessage)
            End If
        End Sub

#End Region

#Region "Registration numbers"

        Private Shared Function Digits(text As String) As Integer()
            Return text.Select(Function(c) AscW(c) - AscW("0"c)).ToArray()
        End Function

        Private Shared Function CheckDigit(d As Integer(), weights As Integer()) As Integer
            Dim sum As Integer = 0
            For i As Integer = 0 To weights.Length - 1
                sum += d(i) * weights(i)
            Next
            Return sum Mod 11 Mod 10
        End Function

        ''' <summary>True for an INN of 10 (organisation) or 12 (person) digits whose check digits fit.</summary>
        Public Shared Function ValidateINN(inn As String) As Boolean
            If inn Is Nothing OrElse Not Regex.IsMatch(inn, "^(\d{10}|\d{12})$") Then Return False
            Dim d = Digits(inn)
            If d.Length = 10 Then Return CheckDigit(d, {2, 4, 10, 3, 5, 9, 4, 6, 8}) = d(9)
            Return CheckDigit(d, {7, 2, 4, 10, 3, 5, 9, 4, 6, 8}) = d(10) AndAlso CheckDigit(d, {3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8}) = d(11)
        End Function

        Public Sub ValidateINN(ctl As Control)
            If ctl.Text.Trim() = String.Empty OrElse ValidateINN(ctl.Text.Trim()) Then MarkValid(ctl) Else MarkError(ctl, "Неверный ИНН")
        End Sub

        ''' <summary>True for an OGRN (13 digits) or OGRNIP (15 digits) whose check digit fits.</summary>
        Public Function ValidateOGRN(ogrn As String) As Boolean
            If ogrn Is Nothing OrElse Not Regex.IsMatch(ogrn, "^(\d{13}|\d{15})$") Then Return False
            Dim body As Long = Long.Parse(ogrn.Substring(0, ogrn.Length - 1))
            Dim divisor As Integer = If(ogrn.Length = 13, 11, 13)
            Return CInt(body Mod divisor Mod 10) = AscW(ogrn(ogrn.Length - 1)) - AscW("0"c)
        End Function

        ''' <summary>True for a SNILS (11 digits, separators allowed) whose check number fits.</summary>
        Public Shared Function ValidateSNILS(snils As String) As Boolean
            Dim text As String = Regex.Replace(If(snils, String.Empty), "[\s\-]", "")
            If Not Regex.IsMatch(text, "^\d{11}$") Then Return False
            Dim d = Digits(text)
            Dim sum As Integer = 0
            For i As Integer = 0 To 8
                sum += d(i) * (9 - i)
            Next
            Dim check As Integer = sum Mod 101
            If check = 100 Then check = 0
            Return check = d(9) * 10 + d(10)
        End Function

        Public Sub ValidateSNILS(ctl As Control)
            If Regex.Replace(ctl.Text, "[\s\-]", "") = String.Empty OrElse ValidateSNILS(ctl.Text) Then MarkValid(ctl) Else MarkError(ctl, "Неверный СНИЛС")
        End Sub

#End Region

    End Class

End Namespace
