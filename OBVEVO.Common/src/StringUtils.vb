Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The texts the program builds for documents and lists: names, addresses, counts with the right
''' word form, SNILS, organisation forms, percentages.
''' </summary>
Public Module StringUtils

    ''' <summary>How much of an address is written: Full gives index, region, town and street; Short leaves the region out.</summary>
    Public Enum AddressForm
        Full = 0
        [Short] = 1
        ' The same two forms under other names.
        [Long] = Full
        Полный = Full
        Почтовый = Full
        OnlyPost = Full
        DeliveryAddress = Full
        ForDispatchRegistry = Full
        PostIndexRegionCityAdress = Full
        FullAddressWithRegion = Full
        FullFiasParts = Full
        RegionAndInicials = Full
        Report = Full
        Y = Full
        ShortForm = [Short]
        ShortLine = [Short]
        SmallForm = [Short]
        Simple = [Short]
        [Partial] = [Short]
        Cut = [Short]
        City = [Short]
        WithoutIndex = [Short]
        BasicAddress = [Short]
        [Default] = [Short]
        Comma = [Short]
        OneRow = [Short]
        OneString = [Short]
        STRING_ONE_LINE = [Short]
        View = [Short]
        ФормаА = [Short]
        Строка_текст = [Short]
        ОбщийВНижнемРегистре = [Short]
    End Enum

    ''' <summary>Which of a manager's addresses letters go to (the manager's default_post_address).</summary>
    Public Enum DefaultPostAddress
        Postal = 0
        Permanent = 1
        Custom = 2
    End Enum

#Region "Names"

    ''' <summary>"Last First Middle".</summary>
    Public Function FullName(firstName As String, middleName As String, lastName As String) As String
        Dim sb As New StringBuilder(If(lastName, String.Empty).Trim())
        If Not String.IsNullOrEmpty(firstName) Then sb.AppendFormat(" {0} {1}", firstName.Trim(), If(middleName, String.Empty).Trim())
        Return sb.ToString().Trim()
    End Function

    Public Function FullName2(firstName As String, lastName As String) As String
        Return (If(lastName, String.Empty).Trim() & " " & If(firstName, String.Empty).Trim()).Trim()
    End Function

    ''' <summary>"Last F. M."</summary>
    Public Function ShortName(firstName As String, middleName As String, lastName As String) As String
        Dim sb As New StringBuilder(If(lastName, String.Empty).Trim())
        For Each part In {firstName, middleName}
            If Not String.IsNullOrWhiteSpace(part) Then sb.Append(" ").Append(part.Trim()(0)).Append(".")
        Next
        Return sb.ToString()
    End Function

    ''' <summary>True for a man, judged by the patronymic (the last word of the text); a woman's ends in -на or -кызы.</summary>
    Public Function GetGenderByMiddleName(middleName As String) As Boolean
        Dim male, female As Boolean
        CheckGenderByMiddleName(middleName, male, female)
        Return Not female
    End Function

    ''' <summary>Sets male or female from the patronymic; returns True when one of them could be told.</summary>
    Public Function CheckGenderByMiddleName(middleName As String, ByRef male As Boolean, ByRef female As Boolean) As Boolean
        Dim word As String = LastWord(middleName)
        male = Regex.IsMatch(word, "(ич|оглы|улы)$")
        female = Regex.IsMatch(word, "(на|кызы|гызы)$")
        Return male OrElse female
    End Function

    ''' <summary>Sets male or female from the surname's ending; returns True when one of them could be told.</summary>
    Public Function CheckGenderByLastName(lastName As String, ByRef male As Boolean, ByRef female As Boolean) As Boolean
        Dim word As String = LastWord(lastName)
        female = Regex.IsMatch(word, "(ова|ева|ёва|ина|ына|ская|цкая|ая)$")
        male = Not female AndAlso Regex.IsMatch(word, "(ов|ев|ёв|ин|ын|ский|цкий|ой|ий)$")
        Return male OrElse female
    End Function

    Private Function LastWord(text As String) As String
        Dim words = If(text, String.Empty).Trim().ToLowerInvariant().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Return If(words.Length = 0, String.Empty, words(words.Length - 1))
    End Function

    ''' <summary>The words of the name; with four, the first is the person's category (e.g. ИП).</summary>
    Public Function GetFioAndType(fio As String) As String()
        Return If(fio, String.Empty).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private ReadOnly OrganizationForms As String(,) = {
        {"Публичное акционерное общество", "ПАО"}, {"Непубличное акционерное общество", "НАО"},
        {"Открытое акционерное общество", "ОАО"}, {"Закрытое акционерное общество", "ЗАО"},
        {"Акционерное общество", "АО"}, {"Общество с ограниченной ответственностью", "ООО"},
        {"Индивидуальный предприниматель", "ИП"}, {"Крестьянское (фермерское) хозяйство", "КФХ"},
        {"Государственное унитарное предприятие", "ГУП"}, {"Муниципальное унитарное предприятие", "МУП"},
        {"Федеральное государственное унитарное предприятие", "ФГУП"}, {"Сельскохозяйственный производственный кооператив", "СПК"}}

    ''' <summary>The name with its legal form abbreviated ("ООО «Ромашка»").</summary>
    Public Function GetOrganizationShortName(name As String) As String
        Return ReplaceForm(name, 0, 1)
    End Function

    ''' <summary>The name with its legal form written out ("Общество с ограниченной ответственностью «Ромашка»").</summary>
    Public Function GetOrganizationFullName(name As String) As String
        Return ReplaceForm(name, 1, 0)
    End Function

    Private Function ReplaceForm(name As String, fromIndex As Integer, toIndex As Integer) As String
        If String.IsNullOrEmpty(name) Then Return String.Empty
        ' Longer forms are tried first, so "Публичное акционерное общество" is not taken for "Акционерное общество".
        For Each i In Enumerable.Range(0, OrganizationForms.GetLength(0)).OrderByDescending(Function(n) OrganizationForms(n, fromIndex).Length)
            Dim pattern As String = "(?<![\p{L}])" & Regex.Escape(OrganizationForms(i, fromIndex)) & "(?![\p{L}])"
            If Regex.IsMatch(name, pattern, RegexOptions.IgnoreCase) Then Return Regex.Replace(name, pattern, OrganizationForms(i, toIndex), RegexOptions.IgnoreCase)
        Next
        Return name
    End Function

#End Region

#Region "Addresses"

    ''' <summary>The non-empty parts of the address joined by commas; the short form leaves the region out.</summary>
    Public Function Address(postIndex As String, region As String, city As String, street As String, Optional form As AddressForm = AddressForm.Full) As String
        Return JoinParts(postIndex, If(form = AddressForm.Full, region, Nothing), city, street)
    End Function

    ''' <summary>The address with its country; withoutCountry leaves the country out.</summary>
    Public Function Address(postIndex As String, country As String, region As String, city As String, street As String, withoutCountry As Boolean) As String
        Return JoinParts(postIndex, If(withoutCountry, Nothing, country), region, city, street)
    End Function

    Public Function GetFullAddress(postIndex As String, region As String, city As String, street As String) As String
        Return JoinParts(postIndex, region, city, street)
    End Function

    ''' <summary>The address of an SRO as printed on envelopes: index, region, district, town, street, house, building, flat.</summary>
    Public Function GetFullSROAddressForEnvelope(postIndex As String, region As String, district As String, city As String, street As String,
                                                 house As String, building As String, flat As String) As String
        Return JoinParts(postIndex, region, district, city, street,
                         If(String.IsNullOrWhiteSpace(house), Nothing, "д. " & house.Trim()),
                         If(String.IsNullOrWhiteSpace(building), Nothing, "корп. " & building.Trim()),
                         If(String.IsNullOrWhiteSpace(flat), Nothing, "кв. " & flat.Trim()))
    End Function

    Private Function JoinParts(ParamArray parts As String()) As String
        Return String.Join(", ", parts.Where(Function(p) Not String.IsNullOrWhiteSpace(p)).Select(Function(p) p.Trim()))
    End Function

#End Region

#Region "Numbers"

    ''' <summary>The form for the count: forms(0) for 1, 21…; forms(1) for 2–4, 22…; forms(2) otherwise. "{0}" in the form takes the count.</summary>
    Public Function GetNumEnding(count As Long, forms As String()) As String
        Return String.Format(forms(FormIndex(count)), count)
    End Function

    ''' <summary>The word for the sum: a fraction takes the form for 2–4 ("2,5 рубля").</summary>
    Public Function GetNumEnding(value As Decimal, form1 As String, form2 As String, form5 As String) As String
        If value <> Decimal.Truncate(value) Then Return form2
        Return {form1, form2, form5}(FormIndex(CLng(Decimal.Truncate(value))))
    End Function

    ''' <summary>The ending for the count: ending1 for 1, 21…; ending234 for 2–4, 22…; the other for the rest.</summary>
    Public Function GetWordEnding(count As Long, ending1 As String, ending234 As String, endingOther As String) As String
        Return {ending1, ending234, endingOther}(FormIndex(count))
    End Function

    Private Function FormIndex(count As Long) As Integer
        Dim n As Long = Math.Abs(count)
        If n Mod 100 > 10 AndAlso n Mod 100 < 20 Then Return 2
        Select Case n Mod 10
            Case 1 : Return 0
            Case 2, 3, 4 : Return 1
            Case Else : Return 2
        End Select
    End Function

    Public Function FormatCurrency(value As Double) As String
        Return Util.FormatCurrency(value)
    End Function

    Public Function FormatCurrency(value As Decimal) As String
        Return Util.FormatCurrency(value)
    End Function

    ''' <summary>A percentage with up to two decimals: "45,5%".</summary>
    Public Function GetPercentString(percent As Double) As String
        Return Math.Round(percent, 2).ToString("0.##", Globalization.CultureInfo.GetCultureInfo("ru-RU")) & "%"
    End Function

    ''' <summary>How many decimals the number needs to be written exactly (at most 10).</summary>
    Public Function GetSignsCount(value As Double) As Integer
        Dim text As String = Math.Round(Math.Abs(value), 10).ToString("0.##########", Globalization.CultureInfo.InvariantCulture)
        Dim dot As Integer = text.IndexOf("."c)
        Return If(dot < 0, 0, text.Length - dot - 1)
    End Function

    Public Function ToRomanNumber(number As Integer) As String
        If number < 0 OrElse number > 3999 Then Throw New ArgumentOutOfRangeException(NameOf(number), "Укажите число в диапазоне [0 — 3999].")
        Dim values As Integer() = {1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1}
        Dim symbols As String() = {"M", "CM", "D", "CD", "C", "XC", "L", "XL", "X", "IX", "V", "IV", "I"}
        Dim sb As New StringBuilder()
        For i As Integer = 0 To values.Length - 1
            While number >= values(i)
                sb.Append(symbols(i))
                number -= values(i)
            End While
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "Text"

    ''' <summary>The text without control characters (tabs, line breaks and the like).</summary>
    Public Function GetStringWithoutControlChar(text As String) As String
        If text Is Nothing Then Return Nothing
        Return New String(text.Where(Function(c) Not Char.IsControl(c)).ToArray())
    End Function

    ''' <summary>Removes the control characters from the text in place.</summary>
    Public Sub ClearControlCharInString(ByRef text As String)
        text = GetStringWithoutControlChar(text)
    End Sub

    ''' <summary>The SNILS digits only.</summary>
    Public Function ClearSnilsFormat(snils As String) As String
        Return Regex.Replace(If(snils, String.Empty), "\D", "")
    End Function

    ''' <summary>The SNILS written 123-456-789 01; other text is returned as it is.</summary>
    Public Function FormatSnils(snils As String) As String
        Dim digits As String = ClearSnilsFormat(snils)
        If digits.Length <> 11 Then Return snils
        Return String.Format("{0}-{1}-{2} {3}", digits.Substring(0, 3), digits.Substring(3, 3), digits.Substring(6, 3), digits.Substring(9, 2))
    End Function

    ''' <summary>A date from text written dd.MM.yyyy or in ISO form; MinDate of Util when there is none.</summary>
    Public Function GetDateFromString(text As String) As Date
        Dim result As Date
        If Date.TryParseExact(If(text, String.Empty).Trim(), {"dd.MM.yyyy", "d.M.yyyy", "dd.MM.yyyy HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"},
                              Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, result) Then Return result
        Return Util.MinDate
    End Function

    ''' <summary>Breaks the words longer than maxLength with line breaks so the text fits a narrow column.</summary>
    Public Function FormatTextWithLongWord(text As String, maxLength As Integer) As String
        If String.IsNullOrEmpty(text) Then Return text
        Return Regex.Replace(text, "\S{" & (maxLength + 1) & ",}",
                             Function(m) String.Join(vbLf, Enumerable.Range(0, (m.Value.Length + maxLength - 1) \ maxLength).
                                                     Select(Function(i) m.Value.Substring(i * maxLength, Math.Min(maxLength, m.Value.Length - i * maxLength)))))
    End Function

    ''' <summary>The text cut into lines that each fit the width (in pixels) in the font; words stay whole where they fit.</summary>
    Public Function DivideStringByWidth(text As String, width As Integer, font As Font) As List(Of String)
        Dim lines As New List(Of String)
        Dim line As String = String.Empty
        For Each word In If(text, String.Empty).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim candidate As String = If(line.Length = 0, word, line & " " & word)
            If line.Length > 0 AndAlso TextRenderer.MeasureText(candidate, font).Width > width Then
                lines.Add(line)
                line = word
            Else
                line = candidate
            End If
        Next
        If line.Length > 0 Then lines.Add(line)
        Return lines
    End Function

#End Region

End Module
