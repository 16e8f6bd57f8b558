''' <summary>
''' The subjects of the Russian Federation and their two-digit codes, as addresses name them
''' (Deptor/Contact region1 and region2 hold the name, id_region and region_code the code). A name
''' is matched without the words that only say what kind of subject it is ("Республика",
''' "область", "г." …), so "Московская обл." and "Московская область" both give 50.
''' </summary>
Partial Public NotInheritable Class RegionAddressHelper

    Private Shared ReadOnly s_regions As String(,) = {
        {"01", "Республика Адыгея"}, {"02", "Республика Башкортостан"}, {"03", "Республика Бурятия"},
        {"04", "Республика Алтай"}, {"05", "Республика Дагестан"}, {"06", "Республика Ингушетия"},
        {"07", "Кабардино-Балкарская Республика"}, {"08", "Республика Калмыкия"},
        {"09", "Карачаево-Черкесская Республика"}, {"10", "Республика Карелия"}, {"11", "Республика Коми"},
        {"12", "Республика Марий Эл"}, {"13", "Республика Мордовия"}, {"14", "Республика Саха (Якутия)"},
        {"15", "Республика Северная Осетия - Алания"}, {"16", "Республика Татарстан"},
        {"17", "Республика Тыва"}, {"18", "Удмуртская Республика"}, {"19", "Республика Хакасия"},
        {"20", "Чеченская Республика"}, {"21", "Чувашская Республика"}, {"22", "Алтайский край"},
        {"23", "Краснодарский край"}, {"24", "Красноярский край"}, {"25", "Приморский край"},
        {"26", "Ставропольский край"}, {"27", "Хабаровский край"}, {"28", "Амурская область"},
        {"29", "Архангельская область"}, {"30", "Астраханская область"}, {"31", "Белгородская область"},
        {"32", "Брянская область"}, {"33", "Владимирская область"}, {"34", "Волгоградская область"},
        {"35", "Вологодская область"}, {"36", "Воронежская область"}, {"37", "Ивановская область"},
        {"38", "Иркутская область"}, {"39", "Калининградская область"}, {"40", "Калужская область"},
        {"41", "Камчатский край"}, {"42", "Кемеровская область"}, {"43", "Кировская область"},
        {"44", "Костромская область"}, {"45", "Курганская область"}, {"46", "Курская область"},
        {"47", "Ленинградская область"}, {"48", "Липецкая область"}, {"49", "Магаданская область"},
        {"50", "Московская область"}, {"51", "Мурманская область"}, {"52", "Нижегородская область"},
        {"53", "Новгородская область"}, {"54", "Новосибирская область"}, {"55", "Омская область"},
        {"56", "Оренбургская область"}, {"57", "Орловская область"}, {"58", "Пензенская область"},
        {"59", "Пермский край"}, {"60", "Псковская область"}, {"61", "Ростовская область"},
        {"62", "Рязанская область"}, {"63", "Самарская область"}, {"64", "Саратовская область"},
        {"65", "Сахалинская область"}, {"66", "Свердловская область"}, {"67", "Смоленская область"},
        {"68", "Тамбовская область"}, {"69", "Тверская область"}, {"70", "Томская область"},
        {"71", "Тульская область"}, {"72", "Тюменская область"}, {"73", "Ульяновская область"},
        {"74", "Челябинская область"}, {"75", "Забайкальский край"}, {"76", "Ярославская область"},
        {"77", "Москва"}, {"78", "Санкт-Петербург"}, {"79", "Еврейская автономная область"},
        {"83", "Ненецкий автономный округ"}, {"86", "Ханты-Мансийский автономный округ - Югра"},
        {"87", "Чукотский автономный округ"}, {"89", "Ямало-Ненецкий автономный округ"},
        {"91", "Республика Крым"}, {"92", "Севастополь"}, {"99", "Байконур"}}

    Private Shared ReadOnly s_kindWords As String() = {"республика", "респ", "область", "обл", "край", "автономный",
        "автономная", "округ", "ао", "аобл", "город", "г", "федерального", "значения", "чувашия", "югра", "алания", "якутия"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The code of the subject a name stands for, or "" when no subject fits. Not strict, a name
    ''' that holds the subject's words among others (such as a full address) also fits.
    ''' </summary>
    Public Shared Function CodeByRegion(ByVal region As String, Optional ByVal strict As Boolean = True) As String
        Dim key As String = NameKey(region)
        If key.Length = 0 Then Return String.Empty
        For i As Integer = 0 To s_regions.GetLength(0) - 1
            Dim subject As String = NameKey(s_regions(i, 1))
            If key = subject OrElse (Not strict AndAlso (" " & key & " ").Contains(" " & subject & " ")) Then Return s_regions(i, 0)
        Next
        Return String.Empty
    End Function

    ''' <summary>The name of the subject with the code (1 and "01" alike), or "" for an unknown code.</summary>
    Public Shared Function RegionByCode(ByVal code As Object) As String
        Dim number As Integer
        If code Is Nothing OrElse Not Integer.TryParse(code.ToString().Trim(), number) Then Return String.Empty
        For i As Integer = 0 To s_regions.GetLength(0) - 1
            If Integer.Parse(s_regions(i, 0)) = number Then Return s_regions(i, 1)
        Next
        Return String.Empty
    End Function

    ''' <summary>Whether the name stands for a subject of the list.</summary>
    Public Shared Function RegionInListRegion(ByVal region As String) As Boolean
        Return CodeByRegion(region) <> String.Empty
    End Function

    ''' <summary>The distinctive words of a name, in lower case, one space apart.</summary>
    Private Shared Function NameKey(ByVal name As String) As String
        If String.IsNullOrWhiteSpace(name) Then Return String.Empty
        Dim text As String = name.ToLowerInvariant().Replace("ё"c, "е"c)
        Dim words As New List(Of String)
        For Each word As String In text.Split({" "c, "."c, ","c, "-"c, "("c, ")"c, "–"c}, StringSplitOptions.RemoveEmptyEntries)
            If Array.IndexOf(s_kindWords, word) < 0 Then words.Add(word)
        Next
        Return String.Join(" ", words)
    End Function

End Class
