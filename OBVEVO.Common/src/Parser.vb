Imports System.Text.RegularExpressions

''' <summary>
''' Takes apart the free-text data the program imports: an address written as comma-separated
''' parts ("123456, Россия, Московская обл., г. Химки, ул. Ленина, д. 1"), dates, passport and
''' account numbers.
''' </summary>
Public NotInheritable Class Parser

    Private Sub New()
    End Sub

    Private Shared ReadOnly IndexPattern As New Regex("^\d{6}$")
    Private Shared ReadOnly CountryPattern As New Regex("^(Россия|Российская Федерация|РФ)$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly FederalCityPattern As New Regex("^((г\.|город)\s*)?(Москва|Санкт-Петербург|Севастополь)$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly RegionPattern As New Regex("(^|\s)(обл\.?|область|край|респ\.?|республика|АО|автономный округ|автономная область)(\s|$)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly CityPattern As New Regex("^(г\.|г\s|город\s|гор\.|пгт\.?\s|рп\.?\s|пос\.|поселок\s|посёлок\s|с\.|село\s|дер\.|деревня\s|ст-ца\s|станица\s)", RegexOptions.IgnoreCase)

    Private Enum PartKind
        Index
        Country
        Region
        City
        Street
    End Enum

    ''' <summary>Each comma-separated part of the address with what it is; the first region and city count, later ones belong to the street.</summary>
    Private Shared Function SplitAddress(address As String) As List(Of KeyValuePair(Of PartKind, String))
        Dim result As New List(Of KeyValuePair(Of PartKind, String))
        Dim hasRegion, hasCity As Boolean
        For Each raw In If(address, String.Empty).Split(","c)
            Dim part As String = raw.Trim()
            If part.Length = 0 Then Continue For
            Dim kind As PartKind = PartKind.Street
            If IndexPattern.IsMatch(part) Then
                kind = PartKind.Index
            ElseIf CountryPattern.IsMatch(part) Then
                kind = PartKind.Country
            ElseIf Not hasRegion AndAlso (RegionPattern.IsMatch(part) OrElse FederalCityPattern.IsMatch(part)) Then
                kind = PartKind.Region
                hasRegion = True
            ElseIf Not hasCity AndAlso CityPattern.IsMatch(part) Then
                kind = PartKind.City
                hasCity = True
            End If
            result.Add(New KeyValuePair(Of PartKind, String)(kind, part))
        Next
        Return result
    End Function

    Private Shared Function PartOf(address As String, kind As PartKind) As String
        Return SplitAddress(address).Where(Function(p) p.Key = kind).Select(Function(p) p.Value).FirstOrDefault()
    End Function

    Public Shared Function GetPostIndex(address As String) As String
        Return If(PartOf(address, PartKind.Index), String.Empty)
    End Function

    Public Shared Function GetCountry(address As String) As String
        Return If(PartOf(address, PartKind.Country), String.Empty)
    End Function

    ''' <summary>The region part; a city of federal significance is its own region.</summary>
    Public Shared Function GetRegion(address As String) As String
        Return If(PartOf(address, PartKind.Region), String.Empty)
    End Function

    ''' <summary>The town part; for a city of federal significance, the city itself.</summary>
    Public Shared Function GetCity(address As String) As String
        Dim city As String = PartOf(address, PartKind.City)
        If city Is Nothing Then
            Dim region As String = GetRegion(address)
            If FederalCityPattern.IsMatch(region) Then city = region
        End If
        Return If(city, String.Empty)
    End Function

    ''' <summary>What is left of the address without its index, region and town.</summary>
    Public Shared Function GetAddress(address As String) As String
        Return String.Join(", ", SplitAddress(address).Where(Function(p) p.Key = PartKind.Street OrElse p.Key = PartKind.Country).Select(Function(p) p.Value))
    End Function

    ''' <summary>What is left of the address without its index, country, region and town.</summary>
    Public Shared Function GetAddressWithCountry(address As String) As String
        Return String.Join(", ", SplitAddress(address).Where(Function(p) p.Key = PartKind.Street).Select(Function(p) p.Value))
    End Function

    ''' <summary>The first match of the pattern in the text, or an empty string.</summary>
    Public Shared Function GetTextEntry(text As String, pattern As String, options As RegexOptions) As String
        Return Regex.Match(If(text, String.Empty), pattern, options).Value
    End Function

    ''' <summary>The first date (dd.MM.yyyy) written in the text, or an empty string.</summary>
    Public Shared Function GetData(text As String) As String
        Return GetTextEntry(text, "\b\d{1,2}\.\d{1,2}\.\d{4}\b", RegexOptions.None)
    End Function

    ''' <summary>The first whole number in the text, or 0.</summary>
    Public Shared Function GetFirstNumber(text As String) As Long
        Dim result As Long
        Long.TryParse(GetTextEntry(text, "\d+", RegexOptions.None), result)
        Return result
    End Function

    ''' <summary>The passport series (four digits, perhaps written 12 34) in the text.</summary>
    Public Shared Function GetSeriesPassport(text As String) As String
        Return GetTextEntry(text, "(?<!\d)\d{2}\s?\d{2}(?!\d)", RegexOptions.None).Replace(" ", "")
    End Function

    ''' <summary>The passport number (six digits) in the text.</summary>
    Public Shared Function GetNumberPassport(text As String) As String
        Return GetTextEntry(text, "(?<!\d)\d{6}(?!\d)", RegexOptions.None)
    End Function

    ''' <summary>Who issued the passport and when: the text from the word "выдан" on.</summary>
    Public Shared Function GetGivenPassport(text As String) As String
        Return GetTextEntry(text, "(?<=выдан[ао]?\s*[:.,]?\s*)\S.*$", RegexOptions.IgnoreCase).Trim()
    End Function

    ''' <summary>The phone number written in the text (after "тел."), or an empty string.</summary>
    Public Shared Function GetPhone(text As String) As String
        Return GetTextEntry(text, "(?<=тел(\.|ефон)?\s*:?\s*)\+?[\d\s\-\(\)]{5,}\d", RegexOptions.IgnoreCase).Trim()
    End Function

    ''' <summary>The bank account number (twenty digits) in the text.</summary>
    Public Shared Function GetAccount(text As String) As String
        Return GetTextEntry(text, "(?<!\d)\d{20}(?!\d)", RegexOptions.None)
    End Function
End Class
