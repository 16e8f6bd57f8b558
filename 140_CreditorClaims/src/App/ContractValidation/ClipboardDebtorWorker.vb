Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports GARTARO.Data.CS.DebtorWorkers.Models
Imports GARTARO.Data.CS.DebtorWorkers.WorkerProps
Imports GARTARO.Data.CS.DebtorWorkers.Validation

Namespace App.ContractValidation
Public NotInheritable Class ClipboardDebtorWorker
Inherits OBVEVO.Domain.Debtor.Worker.DebtorWorker
#Region "RegControl"
   ''' <summary>
   ''' GetAllPassports is called once, when the type is first initialised, and every row shares the
   ''' result.
   ''' </summary>
   Private Shared ReadOnly AllPassports As IEnumerable(Of Passport) = WorkerPropsViewModel.GetAllPassports()
#End Region
#Region "Rules"
''' <summary>
''' Правило проверки валидности ИНН
''' </summary>
   Private ReadOnly INNRule As New INNRule

   ''' <summary>
''' Правило проверки валидности СНИЛС
''' </summary>
   Private ReadOnly SNILSRule As New SNILSRule

   ''' <summary>
''' Правило проверки наличия значения
''' </summary>
   Private ReadOnly RequireRule As New RequireRule

   ''' <summary>
''' Правило проверки того, что значение не может быть числом
''' </summary>
   Private ReadOnly NotDigitRule As New NotDigitRule

   ''' <summary>
''' Правило проверки наличия в строке значения недопустимых символов
''' </summary>
   Private ReadOnly SymbolsRule As New SymbolsRule With {.AllowedChars = "' ', -"}

   ''' <summary>
''' Правило минимальной длины
''' </summary>
   Private ReadOnly MinLengthRuleSeria As New MinLengthRule With {.MinLength = 4, .MustBeDigits = True}

   ''' <summary>
''' Правило минимальной длины
''' </summary>
   Private ReadOnly MinLengthRuleNumber As New MinLengthRule With {.MinLength = 6, .MustBeDigits = True}

   ''' <summary>
''' Правило минимальной длины
''' </summary>
   Private ReadOnly MinLengthRulePhone As New MinLengthRule With {.MinLength = 6, .MustBeDigits = True}

   ''' <summary>
''' Правило проверки даты
''' </summary>
   Private ReadOnly DateRul As New DateRule With {.CanBeEmpty = True, .MinDate = Date.Parse("01.01.1970").Date}
#End Region
#Region "Public Properties"
   Public Property ID As Guid
   ''' <summary>
''' Источник данных
''' </summary>
   Public Property SourceText As String

   ''' <summary>
''' Признак наличия ошибок при парсинге строки
''' </summary>
   Public Property HasError As Boolean
#End Region
#Region "Members"
   ''' <summary>
''' Конструктор
''' </summary>
''' <param name="text">Строка с данными работника</param>
   Public Sub New(text As String)
      ' Null or empty text marks the row as failed and leaves every field unset.
      If String.IsNullOrEmpty(text) Then
' Выходим, не давая разбирать строку
         HasError = True
         SourceText = String.Empty
         Exit Sub
      End If

      SourceText = text

      Dim line As String = SourceText
      Dim datas As String() = line.Split(ControlChars.Tab)

'Проверка наличия элементов в массиве
      If datas.Length = 0 Then
         HasError = True
         SourceText = String.Empty
         Exit Sub
      End If

' Есть как минимум фамилия и имя
      If datas.Length > 1 Then
         ' Columns are read by position. Cells past the end of the row leave their properties
         ' unset.
         LastName = FormatString(datas(0))
         FirstName = FormatString(datas(1))

         If datas.Length > 2 Then
            MiddleName = FormatString(datas(2))
         End If

         If datas.Length > 3 Then
            DocumentType = datas(3)
         End If

         If datas.Length > 4 Then
            DocumentGivenDate = FormatDate(datas(4))
         End If

         If datas.Length > 5 Then
            DocumentGivenBy = datas(5)
         End If

         If datas.Length > 6 Then
            DocumentCode = datas(6)
         End If

         If datas.Length > 7 Then
            DocumentNumber = datas(7)
         End If

         ' Серия документа
         If datas.Length > 8 Then
            DocumentSeries = datas(8)
         End If

         If datas.Length > 9 Then
            Position = FormatStringPosition(datas(9))
         End If

         If datas.Length > 10 Then
            Address = datas(10)
         End If

         If datas.Length > 11 Then
            DateNotification = FormatDate(datas(11))
         End If

         If datas.Length > 12 Then
            OrderDate = FormatDate(datas(12))
         End If

         If datas.Length > 13 Then
            Phone = FormatNumber(datas(13), New Char() {"-"c, "+"c, "("c, ")"c})
         End If

         If datas.Length > 14 Then
            INN = FormatNumber(datas(14))
         End If

         If datas.Length > 15 Then
            SNILS = FormatNumber(datas(15), New Char() {"-"c})
         End If

         If datas.Length > 16 Then
            BankDetails = datas(16).Replace("""""", "\*/").Replace("""", String.Empty).Replace("\*/", """")
         End If

         'Работник считается уволенным при наличии даты приказа об увольнении
         IsFired = (OrderDate <> Date.MinValue)
         IsAssemblyMember = True
         ' PerformCheck keeps any flag raised by the format helpers above and then applies
         ' the validation rules.
         PerformCheck()
      Else
         HasError = True
      End If
   End Sub

   ''' <summary>
''' Вывод на экран
''' </summary>
''' <returns>Строка с ФИО</returns>
   Public Overrides Function ToString() As String
      Return $"{LastName}, {FirstName}, {MiddleName}".Trim().TrimEnd(","c)
   End Function

   ''' <summary>
''' Попытка спарсить строку
''' </summary>
''' <param name="line">Строка</param>
''' <returns>Объект работника если парсинг успешный, иначе Nothing</returns>
   Public Shared Function CreateFromLine(line As String) As ClipboardDebtorWorker
      ' Returns Nothing for an empty line, fewer than two columns, both name cells empty, or a
      ' header row whose first cell is exactly "Фамилия" or second is exactly "Имя". A row with
      ' only one name cell empty is still built and left to PerformCheck.
      Dim result As ClipboardDebtorWorker

      If String.IsNullOrEmpty(line) Then
         result = Nothing
      Else
         Dim datas As String() = line.Split(ControlChars.Tab)

         If datas.Length = 0 Then
            result = Nothing
         ElseIf datas.Length < 2 Then
            result = Nothing
         ElseIf datas.Length >= 2 AndAlso String.IsNullOrEmpty(datas(0)) And String.IsNullOrEmpty(datas(1)) Then
            result = Nothing
         ElseIf datas(0) = "Фамилия" OrElse datas(1) = "Имя" Then
            result = Nothing
         Else
            result = New ClipboardDebtorWorker(line)
         End If
      End If

      Return result
   End Function

   ''' <summary>
''' Форматирование строки - удаляем переносы строки и пробелы в начале и конце, приводим все множественные повторения тире к одинарному, а пробельные символы к одному пробелу
''' </summary>
''' <param name="line">Строка с форматированием</param>
''' <returns>Отформатированная строка</returns>
   Private Function FormatStringPosition(line As String) As String
      ' Only CR LF pairs are removed, so inner lone line feeds stay. For example, "Инженер  ---
      ' программист" becomes "Инженер - программист".
      line = line.Replace(ControlChars.CrLf, String.Empty).Trim()
      line = Regex.Replace(line, "([\-]+)", "-")
      line = Regex.Replace(line, " +", " ")
      Return line
   End Function

   ''' <summary>
''' Форматирование строки - удаляем цифры и все символы, кроме букв, пробелов и тире, отмечая их наличие как ошибку,
    ''' а также удаляем переносы строки и пробелы в начале и конце, приводим все множественные повторения символов тире к одинарному, а пробелы к одному пробелу
''' </summary>
''' <param name="line">Строка с форматированием</param>
''' <returns>Отформатированная строка</returns>
   Private Function FormatString(line As String) As String
      line = line.Replace(ControlChars.CrLf, String.Empty).Trim()
      ' Digits, runs of two or more hyphens, and any character other than a letter, underscore,
      ' whitespace or hyphen all set HasError. HasError is only raised here, never cleared, so a
      ' flag from an earlier call is kept. For example, "Петров--2" is flagged and becomes
      ' "Петров-".
      Dim isMatch As Match = Regex.Match(line, "([^\D]+)|([^\w\s\-]+)|(\-{2,})")
      If isMatch.Success Then HasError = True
      line = Regex.Replace(line, "([^\D]+)|([^\w\s\-]+)", String.Empty) 'Удаление цифр и символов, которые не являются буквами, пробелами и дефисами
      line = Regex.Replace(line, "([\-]+)", "-")
      line = Regex.Replace(line, " +", " ") 'Замена последовательностей пробелов на пробел
      Return line
   End Function

   ''' <summary>
''' Разбор даты - удаляем переносы строки и преобразуем строку в дату
''' </summary>
''' <param name="line">Строка с датой</param>
''' <returns>Дата или Date.MinValue, если дата не указана или не распознана</returns>
   Private Function FormatDate(line As String) As Date
      ' An empty cell means no date and is not an error, while text that fails to parse in the
      ' current culture flags the row. Both return Date.MinValue, which IsFired and IsOrderDate
      ' treat as not set.
      If String.IsNullOrEmpty(line) Then Return Date.MinValue
      line = line.Replace(ControlChars.Lf, String.Empty)
      Dim parsedDate As Date

      If Date.TryParse(line, parsedDate) Then
         Return parsedDate
      Else
         HasError = True
         Return Date.MinValue
      End If
   End Function

   ''' <summary>
''' Форматирование номера - удаляем переносы строки и отмечаем ошибку, если в строке есть буквы, кроме разрешенных
''' </summary>
''' <param name="line">Строка с форматированием</param>
''' <param name="allowedIgnoredChars">Символы, допустимые в строке</param>
''' <returns>Отформатированная строка</returns>
   Private Function FormatNumber(line As String, Optional allowedIgnoredChars As Char() = Nothing) As String
      Dim allowedChars As Char() = allowedIgnoredChars
      If allowedChars Is Nothing Then allowedChars = New Char() {}
      line = line.Replace(ControlChars.Lf, String.Empty)
      ' Whitespace-only input becomes an empty string and is not an error.
      If String.IsNullOrWhiteSpace(line) Then Return String.Empty

      ' Only letters are checked: a letter not in allowedChars flags the row. Digits, spaces and
      ' punctuation always pass, and the text is returned unchanged apart from removed line feeds.
      If Not line.All(Function(ch) Not Char.IsLetter(ch) _
                                   OrElse allowedChars.Contains(ch)) _
         Then HasError = True
      Return line
   End Function

   ''' <summary>
''' Проверка того, что дата приказа раньше даты ознакомления с ним
''' </summary>
''' <returns>Признак того, что дата приказа раньше даты ознакомления</returns>
   Private Function IsOrderDate() As Boolean
      ' Returns True, which PerformCheck treats as an error, only when both dates are set and the
      ' order precedes the notification. A missing date never fails this check.
      If DateNotification <> Date.MinValue And OrderDate <> Date.MinValue Then
         Return OrderDate < DateNotification
      End If

      Return False
   End Function

   ''' <summary>
''' Проверка правила
''' </summary>
''' <param name="value">Проверяемое значение</param>
''' <param name="rule">Правило проверки</param>
''' <returns>Признак того, что правило выполняется</returns>
   Private Function IsValid(value As Object, rule As ValidationRule) As Boolean
      ' WPF ValidationRule objects are used here outside any binding, with the current culture.
      Return rule.Validate(value, Globalization.CultureInfo.CurrentCulture).IsValid
   End Function

   ''' <summary>
''' Выполнение проверки
''' </summary>
   Private Sub PerformCheck()
      ' Checks run in order: names, then INN and SNILS, then dates, then the document, returning
      ' at the first failure. MiddleName has no RequireRule, so it may be empty.
      Dim noError As Boolean = True
      If HasError Then Return
      noError = IsValid(LastName, RequireRule) AndAlso IsValid(LastName, NotDigitRule) AndAlso _
                IsValid(LastName, SymbolsRule)
      If noError = False Then
         HasError = True
         Return
      End If

      noError = IsValid(FirstName, RequireRule) AndAlso IsValid(FirstName, NotDigitRule) AndAlso _
                IsValid(FirstName, SymbolsRule)
      If noError = False Then
         HasError = True
         Return
      End If

      noError = IsValid(MiddleName, NotDigitRule) AndAlso IsValid(MiddleName, SymbolsRule)
      If noError = False Then
         HasError = True
         Return
      End If

      noError = IsValid(INN, INNRule) AndAlso IsValid(SNILS, SNILSRule)
      If noError = False Then
         HasError = True
         Return
      End If

' Дата приказа об увольнении не может быть раньше даты ознакомления с ним
      HasError = IsOrderDate()
      If HasError Then Return
      Dim foundPassport As Passport = Nothing

      If Not String.IsNullOrEmpty(DocumentType) Then
         ' Type names are compared case-insensitively, and the passport with this fixed PassportId
         ' is never matched.
         foundPassport = AllPassports.FirstOrDefault(Function(p) p.TypeName.ToLower() = DocumentType.ToLower() AndAlso p.PassportId <> Guid.Parse("0000012C-0000-0000-0000-000000000000"))
      End If

      ' The 4-digit series and 6-digit number checks are enabled only when DocumentType is empty
      ' or matches no listed passport type. The rules are per-instance fields, so toggling Enabled
      ' affects only this row.
      Dim enable As Boolean = foundPassport Is Nothing
      MinLengthRuleSeria.Enabled = enable
      MinLengthRuleNumber.Enabled = enable
      noError = IsValid(DocumentSeries, MinLengthRuleSeria) AndAlso IsValid(DocumentNumber, MinLengthRuleNumber)
      HasError = Not noError
   End Sub
#End Region

End Class
End Namespace
