Imports OBVEVO.Common

''' <summary>The texts documents and messages are built from.</summary>
Public Class StringUtilsTests

    <Theory>
    <InlineData(1, "Уведомлен 1 кредитор")>
    <InlineData(22, "Уведомлены 22 кредитора")>
    <InlineData(12, "Уведомлены 12 кредиторов")>
    <InlineData(105, "Уведомлены 105 кредиторов")>
    Public Sub CountsTakeTheWordFormRussianNeeds(count As Integer, expected As String)
        Assert.Equal(expected, StringUtils.GetNumEnding(count, {"Уведомлен {0} кредитор", "Уведомлены {0} кредитора", "Уведомлены {0} кредиторов"}))
    End Sub

    <Fact>
    Public Sub SumsInWordsTakeTheFormForFractions()
        Assert.Equal("рубля", StringUtils.GetNumEnding(2.5D, "рубль", "рубля", "рублей"))
        Assert.Equal("рубль", StringUtils.GetNumEnding(101D, "рубль", "рубля", "рублей"))
    End Sub

    <Fact>
    Public Sub AddressesLeaveOutEmptyPartsAndTheRegionInShortForm()
        Assert.Equal("141400, Московская обл., г. Химки, ул. Ленина, д. 1", StringUtils.Address("141400", "Московская обл.", "г. Химки", "ул. Ленина, д. 1", StringUtils.AddressForm.Full))
        Assert.Equal("141400, г. Химки, ул. Ленина, д. 1", StringUtils.Address("141400", "Московская обл.", "г. Химки", "ул. Ленина, д. 1", StringUtils.AddressForm.Short))
        Assert.Equal("г. Химки, ул. Ленина", StringUtils.Address("", Nothing, "г. Химки", "ул. Ленина"))
    End Sub

    <Fact>
    Public Sub LegalFormsAreAbbreviatedAndWrittenOut()
        Assert.Equal("ПАО «Банк»", StringUtils.GetOrganizationShortName("Публичное акционерное общество «Банк»"))
        Assert.Equal("Общество с ограниченной ответственностью «Ромашка»", StringUtils.GetOrganizationFullName("ООО «Ромашка»"))
    End Sub

    <Fact>
    Public Sub GenderIsToldFromNameEndings()
        Dim male, female As Boolean
        Assert.True(StringUtils.CheckGenderByMiddleName("Иванович", male, female))
        Assert.True(male)
        Assert.False(StringUtils.GetGenderByMiddleName("Петрова Анна Сергеевна"))
        Assert.True(StringUtils.CheckGenderByLastName("Смирнова", male, female))
        Assert.True(female)
        Assert.False(StringUtils.CheckGenderByLastName("Ким", male, female))
    End Sub

    <Fact>
    Public Sub SnilsIsWrittenInGroups()
        Assert.Equal("112-233-445 95", StringUtils.FormatSnils("11223344595"))
        Assert.Equal("11223344595", StringUtils.ClearSnilsFormat("112-233-445 95"))
    End Sub
    <Fact>
    Public Sub RegistryQueuesAreNamedInTheCaseAskedFor()
        Assert.Equal("Первая очередь", StringUtils.CreditorQueueName2(1, 1, False, OBVEVO.Domain.Declension.Padezh.Nominative))
        Assert.Equal("третьей очереди (часть 2)", StringUtils.CreditorQueueName2(3, 2, False, OBVEVO.Domain.Declension.Padezh.Genitive))
        ' A developer's queue 3 is its fourth, its queue 10 the third.
        Assert.Equal("четвертой очереди (часть 1)", StringUtils.CreditorQueueName2(3, 1, True, OBVEVO.Domain.Declension.Padezh.Genitive))
        Assert.Equal("Третья очередь (часть 4)", StringUtils.CreditorQueueName2(10, 4, True))
        Assert.Equal("Вторая очередь за реестром", StringUtils.CreditorQueueName2(42, 1, False, OBVEVO.Domain.Declension.Padezh.Nominative))
        Assert.Equal("Перед распределением ликвидационной квоты (часть 3)", StringUtils.CreditorQueueName2(50, 3, False, OBVEVO.Domain.Declension.Padezh.Genitive))
        Assert.Equal("Пятая очередь", StringUtils.ListCreditorQueueCur()(4))
    End Sub

End Class
