' Turns one tab-separated line, such as a pasted spreadsheet row, into a debtor worker record and
' flags whether the row is usable. FromClipboardLine drops short, blank and header lines and hands
' the rest to the constructor. The constructor maps columns by position, cleans names, numbers and
' dates, then runs Validate. The cleaning helpers may set HasError and DateParseFailed along the
' way, but Validate decides the final flag from DateParseFailed and a chain of WPF validation
' rules built in the constructor. Passport types are loaded once into a shared field used by every
' instance.
Imports System.Windows.Controls
Imports System.Text.RegularExpressions
Imports OBVEVO.Domain.Debtor.Worker
Imports GARTARO.Data.CS.DebtorWorkers
Imports GARTARO.Data.CS.DebtorWorkers.Models
Imports GARTARO.Data.CS.DebtorWorkers.Validation

Namespace DebtorWorkerImport
Public NotInheritable Class ParsedDebtorWorker
Inherits DebtorWorker
    Public Property ID As Guid
    Public Property SourceText As String
    Public Property HasError As Boolean
    ''' <summary>
    ''' The rule objects are built before any early return, so they exist even for rows that end in
    ''' error. The series and number thresholds set here (4 and 6 digits) are the ones Validate
    ''' applies to non-passport documents.
    ''' </summary>
    Public Sub New(sourceLine As String)
        SetINNRule = New INNRule
        SetSNILSRule = New SNILSRule
        Setrrequired = New RequireRule
        ValidNums = New NotDigitRule
        
        SetSynvol = New SymbolsRule With {.AllowedChars = "' ', -"}
        SerialValid = New MinLengthRule With {.MinLength = 4, .MustBeDigits = True}
        Numbervallid = New MinLengthRule With {.MinLength = 6, .MustBeDigits = True}
        CodeValid = New MinLengthRule With {.MinLength = 6, .MustBeDigits = True}
        SetDateROZ = New DateRule With {.CanBeEmpty = True,
                                     .MinDate = Date.Parse("01.01.1970").Date}
        ' A null or empty line gives an error row with an empty SourceText and no other fields
        ' set.
        If String.IsNullOrEmpty(sourceLine) Then
            Me.HasError = True
            Me.SourceText = String.Empty
            Return
        Else
            Me.SourceText = sourceLine
        End If

        Dim arrValues As String() = Me.SourceText.Split(New Char() {vbTab})

        If arrValues.Length = 0 Then
            Me.HasError = True
            Me.SourceText = String.Empty
            Return
        End If

        ' Columns map by position, 0 to 16. Missing trailing columns leave their properties at
        ' defaults, and extra columns are ignored. A line with a single column becomes an error
        ' row without running Validate.
        If arrValues.Length > 1 Then
            Me.LastName = Me.FixName(arrValues(0))
            Me.FirstName = Me.FixName(arrValues(1))
            If arrValues.Length > 2 Then Me.MiddleName = Me.FixName(arrValues(2))
            If arrValues.Length > 3 Then Me.DocumentType = arrValues(3)
            If arrValues.Length > 4 Then Me.DocumentGivenDate = Me.ConvertDateString(arrValues(4))
            If arrValues.Length > 5 Then Me.DocumentGivenBy = arrValues(5)
            If arrValues.Length > 6 Then Me.DocumentCode = arrValues(6)
            If arrValues.Length > 7 Then Me.DocumentNumber = arrValues(7)
            If arrValues.Length > 8 Then Me.DocumentSeries = arrValues(8)
            If arrValues.Length > 9 Then Me.Position = Me.FixStr(arrValues(9))
            If arrValues.Length > 10 Then Me.Address = arrValues(10)
            If arrValues.Length > 11 Then Me.DateNotification = Me.ConvertDateString(arrValues(11))
            If arrValues.Length > 12 Then Me.OrderDate = Me.ConvertDateString(arrValues(12))
            ' FixNum only checks the value, so separators such as dashes and brackets stay in the
            ' stored Phone and SNILS.
            If arrValues.Length > 13 Then Me.Phone = Me.FixNum(arrValues(13), New Char() {"-"c, "+"c, "("c, ")"c})
            If arrValues.Length > 14 Then Me.INN = Me.FixNum(arrValues(14))
            If arrValues.Length > 15 Then Me.SNILS = Me.FixNum(arrValues(15), New Char() {"-"c})
            ' Undoes spreadsheet quoting: doubled quotes are parked as a placeholder, lone quotes
            ' are dropped, then the placeholder becomes one quote. For example, "Bank ""X"""
            ' becomes Bank "X".
            If arrValues.Length > 16 Then Me.BankDetails = arrValues(16).Replace("""""", "\*/").Replace("""", String.Empty).Replace("\*/", """")
            ' An empty or unparsable order date comes back as Date.MinValue, so only a
            ' successfully parsed order date marks the worker as fired.
            Me.IsFired = Me.OrderDate <> Date.MinValue
            Me.IsAssemblyMember = True
            Me.Validate()
        Else
            Me.HasError = True
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return $"{Me.LastName}, {Me.FirstName}, {Me.MiddleName}".Trim
    End Function

    ''' <summary>
    ''' Returns Nothing instead of an error row for lines with fewer than two columns, with both
    ''' name columns empty, or that look like the header row (Фамилия first or Имя second), so
    ''' callers can skip them. Every other line becomes a ParsedDebtorWorker, possibly with HasError
    ''' set.
    ''' </summary>
    Public Shared Function FromClipboardLine(line As String) As ParsedDebtorWorker
        If String.IsNullOrEmpty(line) Then Return Nothing
        Dim columns = line.Split(New Char() {vbTab})
        If columns.Length = 0 OrElse columns.Length < 2 Then
            Return Nothing
        End If

        If columns.Length >= 2 AndAlso String.IsNullOrEmpty(columns(0)) And String.IsNullOrEmpty(columns(1)) Then
            Return Nothing
        End If

        If columns(0) = "Фамилия" OrElse columns(1) = "Имя" Then Return Nothing
        Return New ParsedDebtorWorker(line)
    End Function

    ''' <summary>
    ''' Does the same cleanup as FixName but removes no characters and leaves HasError alone. For
    ''' example, " Senior  --  clerk " becomes "Senior - clerk".
    ''' </summary>
    Private Function FixStr(value As String) As String
        value = value.Replace(vbCrLf, String.Empty).Trim()
        value = Regex.Replace(value, "([\-]+)", "-")
        value = Regex.Replace(value, " +", " ")
        Return value
    End Function
    Private SetINNRule As INNRule
    Private SetSNILSRule As SNILSRule
    Private Setrrequired As RequireRule
    Private ValidNums As NotDigitRule
    Private SetSynvol As SymbolsRule
    Private SerialValid As MinLengthRule
    Private Numbervallid As MinLengthRule
    Private CodeValid As MinLengthRule
    Private SetDateROZ As DateRule
    ''' <summary>
    ''' Set only by ConvertDateString and never cleared, so Validate can keep a bad date in error
    ''' after it resets HasError.
    ''' </summary>
    Private DateParseFailed As Boolean
    ''' <summary>
    ''' Flags digits, symbols and runs of hyphens, then strips digits and symbols and collapses
    ''' hyphens and spaces. For example, "Ив4анов--Петров!" sets HasError and returns
    ''' "Иванов-Петров".
    ''' </summary>
    Private Function FixName(value As String) As String
        value = value.Replace(vbCrLf, String.Empty).Trim()
        Dim invalidMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(value, "([^\D]+)|([^\w\s\-]+)|(\-{2,})")
        Me.HasError = invalidMatch.Success
        value = Regex.Replace(value, "([^\D]+)|([^\w\s\-]+)", String.Empty)
        value = Regex.Replace(value, "([\-]+)", "-")
        value = Regex.Replace(value, " +", " ")
        Return value
    End Function

    ''' <summary>
    ''' An empty value means "no date" and is not an error. Parsing uses the current culture.
    ''' Date.MinValue doubles as the "no date" marker for IsFired and ValidateDate.
    ''' </summary>
    Private Function ConvertDateString(value As String) As DateTime
        If String.IsNullOrEmpty(value) Then Return Date.MinValue
        value = value.Replace(vbLf, String.Empty)
        Dim parsedDate As Date

        If Date.TryParse(value, parsedDate) Then
            Return parsedDate
        Else
            Me.HasError = True
            Me.DateParseFailed = True
            Return Date.MinValue
        End If
    End Function

    ''' <summary>
    ''' Fails only on letters not listed in allowedChars. Digits, spaces and punctuation pass and
    ''' are kept in the returned value. Whitespace-only input becomes an empty string without an
    ''' error.
    ''' </summary>
    Private Function FixNum(value As String, Optional allowedChars As Char() = Nothing) As String

        If allowedChars Is Nothing Then allowedChars = New Char() {}

        value = value.Replace(vbLf, String.Empty)

        If String.IsNullOrWhiteSpace(value) Then
            Return String.Empty
        End If

        If Not value.All(Function(c) Not Char.IsLetter(c) OrElse allowedChars.Contains(c)) Then Me.HasError = True

        Return value
    End Function

    ''' <summary>
    ''' Returns True only when both dates are set and the order date is earlier than the
    ''' notification date. For example, an order on 10.03 with a notification on 15.03 gives True.
    ''' If either date is missing, it returns False.
    ''' </summary>
    Private Function ValidateDate() As Boolean
        If Me.DateNotification = Date.MinValue Or Me.OrderDate = Date.MinValue Then
            Return False
        Else
            If Me.OrderDate < Me.DateNotification Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Calls the WPF ValidationRule with the current culture and keeps only its IsValid result.
    ''' </summary>
    Private Function ValidateModel(value As Object, rule As ValidationRule) As Boolean
        Return rule.Validate(value, System.Globalization.CultureInfo.CurrentCulture).IsValid
    End Function

    ''' <summary>
    ''' HasError is reset first, so flags set while the columns were parsed do not carry over,
    ''' except an unparsable date, which keeps the row in error.
    ''' Checks stop at the first failure.
    ''' </summary>
    Private Sub Validate()
        Me.HasError = Me.DateParseFailed
        If Me.HasError Then Return

        ' The required rule applies to the last and first names only. The middle name may be empty
        ' but must still pass the digit and symbol rules.
        Me.HasError = Not Me.ValidateModel(Me.LastName, Setrrequired) OrElse Not ValidateModel(Me.LastName, ValidNums) OrElse Not ValidateModel(Me.LastName, SetSynvol)
        If Me.HasError Then Return
        Me.HasError = Not Me.ValidateModel(Me.FirstName, Setrrequired) OrElse Not ValidateModel(Me.FirstName, ValidNums) OrElse Not ValidateModel(Me.FirstName, SetSynvol)
        If Me.HasError Then Return
        Me.HasError = Not Me.ValidateModel(Me.MiddleName, ValidNums) OrElse Not ValidateModel(Me.MiddleName, SetSynvol)
        If Me.HasError Then Return
        Me.HasError = Not Me.ValidateModel(Me.INN, SetINNRule) OrElse Not ValidateModel(Me.SNILS, SetSNILSRule)
        If Me.HasError Then Return
        ' A True result from ValidateDate counts as an error here.
        Me.HasError = Me.ValidateDate()
        If Me.HasError Then Return

        ' With no DocumentType, or a type that matches no passport entry, rsn stays Nothing and
        ' the shortened series and number checks below are enabled.
        Dim rsn As Passport = Nothing
        If Not String.IsNullOrEmpty(Me.DocumentType) Then
            rsn = Passports.FirstOrDefault(AddressOf GetEntry)
        End If
        Dim sd As Boolean = rsn Is Nothing
        ' Серия и номер документа проверяется согласно правилам сокращенных проверок для документов отличных от Паспорта
        SerialValid.Enabled = sd
        Numbervallid.Enabled = sd
        ' When the rules are disabled because the type matched a passport, this line is expected
        ' to pass. Otherwise the series needs at least 4 digits and the number at least 6.
        Me.HasError = Not ValidateModel(Me.DocumentSeries, SerialValid) OrElse Not ValidateModel(Me.DocumentNumber, Numbervallid)
        If Me.HasError Then Return
    End Sub

    ''' <summary>
    ''' Initialized once, when the type is first used, and shared by all parsed rows.
    ''' </summary>
    Private ReadOnly Shared Passports As IEnumerable(Of Passport) = WorkerProps.WorkerPropsViewModel.GetAllPassports()

    Private Function GetEntry(passport As Passport) As Boolean
        ' Matches the type name case-insensitively and excludes the entry with that fixed id.
        Return passport.TypeName.ToLower() = Me.DocumentType.ToLower AndAlso passport.PassportId <> Guid.Parse("0000012C-0000-0000-0000-000000000000")
    End Function
End Class
End Namespace
