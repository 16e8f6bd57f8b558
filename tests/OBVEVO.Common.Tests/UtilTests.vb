Imports OBVEVO.Common

''' <summary>The conversions that data in the database and in documents rests on.</summary>
Public Class UtilTests

    <Fact>
    Public Sub EncryptedTextDecryptsToTheOriginal()
        Dim secret As String = "Пароль управляющего: p@ss 123"
        Dim encrypted As String = Util.EncriptString(secret)

        Assert.NotEqual(secret, encrypted)
        Assert.Equal(secret, Util.DecriptString(encrypted))
    End Sub

    <Fact>
    Public Sub OldNumericIdsMapToGuidsAndBack()
        Dim key As Guid = Util.ConvertLongToGuid(10443)

        Assert.Equal(10443L, Util.ConvertGuidToLong(key))
        Assert.Equal(10443, Util.ConvertGuidToInt(key))
        Assert.Equal(key, Util.ParseGuid("10443"))
        Assert.Equal(key, Util.ParseGuid(Util.FormatGuid(key)))
        Assert.Equal(Guid.Empty, Util.ParseGuid("not a key"))
    End Sub

    <Fact>
    Public Sub DatesRoundTripInBothForms()
        Dim day As New Date(2024, 3, 8)

        Assert.Equal("08.03.2024", Util.GetDate(day, Util.DateFormat.Short))
        Assert.Equal("8 марта 2024 г.", Util.GetDate(day, Util.DateFormat.Long))
        Assert.Equal(day, Util.ParseDate("8 марта 2024 г.", Util.DateFormat.Long))
        Assert.Equal(day, Util.ParseDate("08.03.2024", Util.DateFormat.ShortDate))
        Assert.Equal("08.03.2024", Util.GetDateLongToShort("8 марта 2024 г."))
        Assert.Equal(Util.MinDate, Util.ParseDate("32.13.2024", Util.DateFormat.Short))
        Assert.Equal(Date.Now.Date, Util.ParseDate(Util.GetDate(Util.MinDate, Util.DateFormat.LongDate), Util.DateFormat.Long))
    End Sub

    <Fact>
    Public Sub SumsAreWrittenWithSpacesAndTwoDecimals()
        Assert.Equal("1 234 567,50", Util.FormatCurrency(1234567.5))
        Assert.Equal("0,00", Util.FormatCurrency(0D))
        Assert.Equal(1234567.5, Util.ParseCurrency("1 234 567,50"))
        Assert.Equal(12.3, Util.ParseCurrency("12.30"))
    End Sub

    <Fact>
    Public Sub MonthsBetweenIncludeBothEnds()
        Dim months = Util.GetMonthsBetweenTwoDate(New Date(2023, 11, 20), New Date(2024, 2, 3)).ToList()

        Assert.Equal({New Date(2023, 11, 1), New Date(2023, 12, 1), New Date(2024, 1, 1), New Date(2024, 2, 1)}, months)
    End Sub

    <Fact>
    Public Sub FileNamesLoseTheCharactersFilesCannotHold()
        Assert.Equal("ООО Ромашка - отчет 1 2", Util.NormalizeFileName(" ООО «Ромашка» / отчет 1:2 "))
        Assert.Equal("Отчет_за_2024_год", Util.NormalizeFileNameWithSpacesDots("Отчет за 2024.год"))
    End Sub

    <Fact>
    Public Sub PasswordHashIsTheMd5OfTheText()
        Assert.Equal("202cb962ac59075b964b07152d234b70", Util.ComputeHashValue("123"))
    End Sub

    <Fact>
    Public Sub AddressesSplitIntoTheirParts()
        Dim address As String = "141400, Россия, Московская обл., г. Химки, ул. Ленина, д. 1"

        Assert.Equal("141400", Parser.GetPostIndex(address))
        Assert.Equal("Россия", Parser.GetCountry(address))
        Assert.Equal("Московская обл.", Parser.GetRegion(address))
        Assert.Equal("г. Химки", Parser.GetCity(address))
        Assert.Equal("Россия, ул. Ленина, д. 1", Parser.GetAddress(address))
        Assert.Equal("ул. Ленина, д. 1", Parser.GetAddressWithCountry(address))
        Assert.Equal("г. Москва", Parser.GetCity("101000, г. Москва, ул. Мясницкая, д. 7"))
    End Sub

    <Fact>
    Public Sub ImportedPassportAndContactDataSplitIntoFields()
        Dim passport As String = "паспорт 45 06 123456 выдан ОВД Тверского р-на г. Москвы 12.03.2005"

        Assert.Equal("4506", Parser.GetSeriesPassport(passport))
        Assert.Equal("123456", Parser.GetNumberPassport(passport))
        Assert.Equal("ОВД Тверского р-на г. Москвы 12.03.2005", Parser.GetGivenPassport(passport))
        Assert.Equal("12.03.2005", Parser.GetData(passport))
        Assert.Equal("8 (495) 123-45-67", Parser.GetPhone("125009, г. Москва, ул. Тверская, д. 1, тел. 8 (495) 123-45-67"))
        Assert.Equal("40702810900000012345", Parser.GetAccount("р/с 40702810900000012345 в ПАО Банк, БИК 044525225"))
    End Sub
End Class
