' Checks the layout of creditor-register tables that arrive as rows of cells, and copies register
' records into contact rows. GetTables builds the ImportCreditorTable descriptors for a queue and
' part. FindStartHand tests whether a row's first cell holds the first header title. CompareHand
' matches a header row against the descriptor's Hand entries and stores the matched column
' positions in HandsIndex. CheckEndCondition reads the first of those positions, so it relies on a
' successful CompareHand for the same table. ApplyCreditorRecord writes a CreditorRecord into a
' ContactDS.ContactRow and returns warning text, and the Format and Append helpers render records
' and contacts as indented text.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Interop
Imports OBVEVO.Data
Imports App.CreditorImport

Namespace OBVEVO.Interop
Public Class ImportCreditorHelper

#Region " Найти ключевое слово в строке "

    ''' <summary>
    ''' Returns True as soon as one cell equals the keyword after both are trimmed and lower-cased;
    ''' an empty row gives False.
    ''' </summary>
    Public Shared Function FindTableKeyWordInRow(ByVal keyword As String, ByVal keyRow As ArrayList) As Boolean
        For Each value As String In keyRow
            If value.Trim.ToLower = keyword.Trim.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Поиск начала шапки таблицы "

    ''' <summary>
    ''' Only the first title of the first Hand entry is used, and it only has to occur somewhere
    ''' inside the row's first cell. The search is a case-sensitive substring test, so "№ п/п
    ''' реестра" matches a title "№ п/п".
    ''' </summary>
    Public Shared Function FindStartHand(ByVal table As ImportCreditorTable, ByVal row As ArrayList) As Boolean
        Dim title() As String = table.Hand(0)
        If row(0).ToString.IndexOf(title(0)) <> -1 Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region " Проверка конца таблицы "

    ''' <summary>
    ''' The cell in the first matched header column decides the end. An empty cell or one not
    ''' starting with a digit ends the table. For example, "12" continues the table and "Итого" ends
    ''' it.
    ''' </summary>
    Public Shared Function CheckEndCondition(ByVal table As ImportCreditorTable, ByVal row As ArrayList) As Boolean
        Dim startIndex As String = row(table.HandsIndex(0)).ToString.Trim
        If startIndex = String.Empty OrElse Not Char.IsDigit(startIndex(0)) Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Найти первый не пустой элемент в массиве"

    ''' <summary>
    ''' Returns the index of the first cell from startindex onward that is neither Nothing nor an
    ''' empty string, or -1 if none remains. A cell holding only spaces counts as filled.
    ''' </summary>
    Public Shared Function FirstNotNullItem(ByVal row As ArrayList, ByVal startindex As Integer) As Integer
        For i As Integer = startindex To row.Count - 1
            If Not (row(i) Is Nothing) AndAlso CStr(row(i)) <> String.Empty Then
                Return i
            End If
        Next
        Return -1
    End Function

#End Region

#Region "Проверка соответствия шапок"

    ''' <summary>
    ''' Walks the Hand entries in order and pairs each with the next filled cell of rowHand, which
    ''' skips the blanks left by merged cells. Each cell must contain the entry's first title, and
    ''' the cell below it in rowDigitHand must hold the entry's 1-based position. For example, Hand
    ''' with three entries, rowHand ["№","","Имя","Сумма"] and rowDigitHand ["1","","2","3"] give
    ''' HandsIndex [0,2,3]. The first mismatch is logged and returns False, leaving HandsIndex
    ''' unchanged.
    ''' </summary>
    Public Shared Function CompareHand(ByVal table As ImportCreditorTable, ByVal rowHand As ArrayList, ByVal rowDigitHand As ArrayList, ByVal _LogReport As WriteLog) As Boolean
        Dim sumcount As New ArrayList
        Dim i As Integer = 0
        '   номер индекса
        For Each RowText() As String In table.Hand
            ' Running out of filled cells before all Hand entries are matched means the sheet has
            ' fewer columns than the format.
            Dim itemindex As Integer = FirstNotNullItem(rowHand, i)
            If itemindex = -1 Then
                _LogReport.WriteLogText("Количество колонок в таблице не соотвествует формату файла реестра")
                Return False
            End If
            If CStr(rowHand(itemindex)).IndexOf(RowText(0)) = -1 Then
                _LogReport.WriteLogText(String.Format("Название колонки «{0}» не соотвествует формату файла реестра", CStr(rowHand(itemindex))))
                Return False
            End If
            ' Array.IndexOf compares the String arrays by reference, so this is the entry's own
            ' position plus one.
            Dim ind As Integer = Array.IndexOf(table.Hand, RowText) + 1
            If StringUtil.ParseInt(CStr(rowDigitHand(itemindex))) <> ind Then
                _LogReport.WriteLogText(String.Format("Номер колонки «{0}» не соотвествует формату файла реестра»", CStr(rowHand(itemindex))))
                Return False
            End If
            sumcount.Add(itemindex)
            ' The next search starts after the matched cell, so columns must appear in the same
            ' order as Hand.
            i = itemindex + 1
        Next
        ' HandsIndex is replaced only after every column has matched.
        table.HandsIndex = sumcount
        Return True
    End Function

#End Region

#Region " Сравнение строки "

    ''' <summary>
    ''' Strings are equal if they match after removing all spaces, CR and LF and lower-casing.
    ''' "Сумма" followed by a line break and "требования" matches "сумма требования"; tabs are kept.
    ''' </summary>
    Public Shared Function CompareString(ByVal str1 As String, ByVal str2 As String) As Boolean

        str1 = str1.Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "").ToLower
        str2 = str2.Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "").ToLower

        Return str1 = str2
    End Function

#End Region

#Region " Проверка поля (строковый тип) "

    ''' <summary>
    ''' In VB, Nothing compares equal to String.Empty, so a Nothing value returns False before
    ''' Length is read.
    ''' </summary>
    Public Shared Function CheckStringField(ByVal value As String, ByVal minlength As Integer) As Boolean

        If value = String.Empty Then Return False
        If value.Length < minlength Then Return False

        Return True
    End Function

#End Region

#Region " Получение таблиц очереди импорта "

    ''' <summary>
    ''' Returns the table descriptors for one queue and part, or for every queue when _All is set.
    ''' The Boolean constructor argument is True for the first table of most groups. Queue numbers
    ''' other than -1, 1, 2, 3, 10 and 41 to 44 yield an empty list unless _All is set.
    ''' </summary>
    Public Shared Function GetTables(ByVal _QueueNo As Integer, ByVal _Part As Integer, Optional _All As Boolean = False) As ArrayList

        Dim ListTable As New ArrayList

        Dim IsFL_UL As Boolean = _QueueNo = 3 OrElse _QueueNo = 10
        Dim IsFOIV_FOMSU As Boolean = _QueueNo = 43 OrElse _QueueNo = 44
        ' With queue -1 the list holds only the leading tables 1, 4, 7, 11 and 17, all tagged -1
        ' and the caller's part. The jumps below then skip every other group.
        If _QueueNo = -1 AndAlso Not _All Then
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable1, CreditorTableSchems.TitleTable1, CreditorTableSchems.HandTable1, True, _QueueNo, _Part))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable4, CreditorTableSchems.TitleTable4, CreditorTableSchems.HandTable4, True, _QueueNo, _Part))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable7, CreditorTableSchems.TitleTable7, CreditorTableSchems.HandTable7, True, _QueueNo, _Part))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable11, CreditorTableSchems.TitleTable11, CreditorTableSchems.HandTable11, True, _QueueNo, _Part))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable17, CreditorTableSchems.TitleTable17, CreditorTableSchems.HandTable17, True, _QueueNo, _Part))
        End If
        ' Queues 1 and 41, or _All, fall through to tables 1 to 3. Any other queue jumps past
        ' them.
        Select Case _QueueNo
            Case 1, 41
            Case Else : If Not _All Then GoTo end1
        End Select

        ' Under _All the queue tag is forced to 1 here, 2 for tables 4 to 6 and 3 for the later
        ' groups, whatever _QueueNo was.
        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable1, CreditorTableSchems.TitleTable1, CreditorTableSchems.HandTable1, True, IIf(_All, 1, _QueueNo), 1))
        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable2, CreditorTableSchems.TitleTable2, CreditorTableSchems.HandTable2, False, IIf(_All, 1, _QueueNo), 1))
        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable3, CreditorTableSchems.TitleTable3, CreditorTableSchems.HandTable3, False, IIf(_All, 1, _QueueNo), 1))
end1:
        ' Queues 2 and 42, or _All, reach tables 4 to 6.
        Select Case _QueueNo
            Case 2, 42
            Case Else : If Not _All Then GoTo end2
        End Select

        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable4, CreditorTableSchems.TitleTable4, CreditorTableSchems.HandTable4, True, IIf(_All, 2, _QueueNo), 1))
        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable5, CreditorTableSchems.TitleTable5, CreditorTableSchems.HandTable5, False, IIf(_All, 2, _QueueNo), 1))
        ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable6, CreditorTableSchems.TitleTable6, CreditorTableSchems.HandTable6, False, IIf(_All, 2, _QueueNo), 1))
end2:
        ' Queues 3, 10, 43 and 44 choose the group by _Part: 1 gives tables 7 to 10, 2 gives 11 to
        ' 13, 3 gives 15 and 16, 4 gives 17 to 19. _All adds all four groups, 18 tables in total.
        If ((IsFL_UL OrElse IsFOIV_FOMSU) AndAlso _Part = 1) OrElse _All Then
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable7, CreditorTableSchems.TitleTable7, CreditorTableSchems.HandTable7, True, IIf(_All, 3, _QueueNo), 1))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable8, CreditorTableSchems.TitleTable8, CreditorTableSchems.HandTable8, False, IIf(_All, 3, _QueueNo), 1))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable9, CreditorTableSchems.TitleTable9, CreditorTableSchems.HandTable9, False, IIf(_All, 3, _QueueNo), 1))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable10, CreditorTableSchems.TitleTable10, CreditorTableSchems.HandTable10, False, IIf(_All, 3, _QueueNo), 1))
        End If
        If ((IsFL_UL OrElse IsFOIV_FOMSU) AndAlso _Part = 2) OrElse _All Then
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable11, CreditorTableSchems.TitleTable11, CreditorTableSchems.HandTable11, True, IIf(_All, 3, _QueueNo), 2))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable12, CreditorTableSchems.TitleTable12, CreditorTableSchems.HandTable12, False, IIf(_All, 3, _QueueNo), 2))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable13, CreditorTableSchems.TitleTable13, CreditorTableSchems.HandTable13, False, IIf(_All, 3, _QueueNo), 2))
        End If
        'Оналах на 1 шаг отодвинуты
        If ((IsFL_UL OrElse IsFOIV_FOMSU) AndAlso _Part = 3) OrElse _All Then
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable15, CreditorTableSchems.TitleTable15, CreditorTableSchems.HandTable15, False, IIf(_All, 3, _QueueNo), 3))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable16, CreditorTableSchems.TitleTable16, CreditorTableSchems.HandTable16, False, IIf(_All, 3, _QueueNo), 3))
        End If
        If ((IsFL_UL OrElse IsFOIV_FOMSU) AndAlso _Part = 4) OrElse _All Then
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable17, CreditorTableSchems.TitleTable17, CreditorTableSchems.HandTable17, True, IIf(_All, 3, _QueueNo), 4))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable18, CreditorTableSchems.TitleTable18, CreditorTableSchems.HandTable18, False, IIf(_All, 3, _QueueNo), 4))
            ListTable.Add(New ImportCreditorTable(CreditorTableSchems.KeywordTable19, CreditorTableSchems.TitleTable19, CreditorTableSchems.HandTable19, False, IIf(_All, 3, _QueueNo), 4))
        End If

        Return ListTable
    End Function

#End Region

    ''' <summary>
    ''' Prefix for per-row log messages; for example, 5 gives "Строка №5: ".
    ''' </summary>
    Public Shared Function RowNumberString(ByVal number As Integer) As String
        Return String.Format("Строка №{0}: ", number)
    End Function

    ''' <summary>
    ''' Five lines, each indented three spaces and ending in a newline, showing the raw register
    ''' text of a record.
    ''' </summary>
    Friend Shared Function FormatCreditorDetails(ByVal data As CreditorRecord) As String
        Dim sb As New System.Text.StringBuilder

        sb.Append(String.Format("   Паспортные данные: {0}", data.PassportData))
        sb.Append(Environment.NewLine)
        sb.Append(String.Format("   Почтовый адрес, контакты: {0}", data.NoticeAddress))
        sb.Append(Environment.NewLine)
        sb.Append(String.Format("   Место нахождения: {0}", data.LegalAddress))
        sb.Append(Environment.NewLine)
        sb.Append(String.Format("   Ф.И.О. руководителя: {0}", data.Director))
        sb.Append(Environment.NewLine)
        sb.Append(String.Format("   Банковские реквизиты: {0}", data.BankDetails))
        sb.Append(Environment.NewLine)

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Renders a contact as nested lines through AppendField and AppendLabel. The address fields
    ''' without a suffix hold the location that ApplyCreditorRecord takes from LegalAddress, and the
    ''' fields ending in 2 hold the postal address taken from NoticeAddress. Null columns are shown
    ''' as empty values.
    ''' </summary>
    Friend Shared Function FormatContactCard(ByVal contact As OBVEVO.Data.ContactDS.ContactRow) As String
        Dim sb As New System.Text.StringBuilder

        AppendField("Наименование (Ф.И.О.)", BO.ContactBO.GetFullName(contact), sb, 1)
        ' Any type other than the Person type is labelled as a legal entity.
        AppendField("Тип кредитора", IIf(contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person), "Физическое лицо", "Юридическое лицо"), sb, 1)

        Dim value As String
        ' Only the Company type gets a director line; every other type gets the passport block
        ' instead.
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company) Then
            If Not contact.IsdirectorNull Then
                value = contact.director
            Else
                value = String.Empty
            End If
            AppendField("Руководитель", value, sb, 1)
        Else
            ' An empty label writes an indented bare colon that heads the level-2 sub-fields below
            ' it.
            AppendLabel("", sb, 1)
            If Not contact.Ispassport_seriesNull Then
                value = contact.passport_series
            Else
                value = String.Empty
            End If
            AppendField("Серия", value, sb, 2)
            If Not contact.Ispassport_numberNull Then
                value = contact.passport_number
            Else
                value = String.Empty
            End If
            AppendField("Номер", value, sb, 2)
            If Not contact.Ispassport_givenNull Then
                value = contact.passport_given
            Else
                value = String.Empty
            End If
            AppendField("Выдан", value, sb, 2)
        End If

        If Not contact.Isbank_is_structuredNull Then
            value = contact.bank_requisites
        Else
            value = String.Empty
        End If
        AppendField("Банк", value, sb, 1)

        ' First address block, built from the location columns.
        AppendLabel("", sb, 1)
        If Not contact.Ispost_indexNull Then
            value = contact.post_index
        Else
            value = String.Empty
        End If
        AppendField("Индекс", value, sb, 2)
        If Not contact.Isregion1Null Then
            value = contact.region1
        Else
            value = String.Empty
        End If
        AppendField("Регион", value, sb, 2)
        If Not contact.IscityNull Then
            value = contact.city
        Else
            value = String.Empty
        End If
        AppendField("Город", value, sb, 2)
        If Not contact.Isa_addressNull Then
            value = contact.a_address
        Else
            value = String.Empty
        End If
        AppendField("Адрес", value, sb, 2)

        ' Second address block, built from the postal columns.
        AppendLabel("", sb, 1)
        If Not contact.Ispost_index2Null Then
            value = contact.post_index2
        Else
            value = String.Empty
        End If
        AppendField("Индекс", value, sb, 2)
        If Not contact.Isregion2Null Then
            value = contact.region2
        Else
            value = String.Empty
        End If
        AppendField("Регион", value, sb, 2)
        If Not contact.Iscity2Null Then
            value = contact.city2
        Else
            value = String.Empty
        End If
        AppendField("Город", value, sb, 2)
        If Not contact.Isa_address2Null Then
            value = contact.a_address2
        Else
            value = String.Empty
        End If
        AppendField("Адрес", value, sb, 2)

        AppendField("Контактные телефоны", contact.phone, sb, 1)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The loop runs from 0 through level inclusive, so level 1 gives eight spaces, level 2 gives
    ''' twelve, and level -1 gives an empty string.
    ''' </summary>
    Friend Shared Function Indent(ByVal level As Integer) As String
        Dim result As String = String.Empty
        For i As Integer = 0 To level
            result += "    "
        Next
        Return result
    End Function

    Friend Shared Sub AppendLabel(ByVal title As String, ByVal sb As System.Text.StringBuilder, ByVal level As Integer)
        sb.AppendFormat("{0}{1}:", Indent(level), title)
        sb.Append(Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Writes "indent title: value" plus a newline; a Nothing value prints as empty.
    ''' </summary>
    Friend Shared Sub AppendField(ByVal title As String, ByVal value As String, ByVal sb As System.Text.StringBuilder, ByVal level As Integer)
        sb.AppendFormat("{0}{1}: {2}", Indent(level), title, value)
        sb.Append(Environment.NewLine)
    End Sub

    ''' <summary>
    ''' For companies the whole name goes into lastname. For other types the trimmed name is split
    ''' at its first two spaces into lastname, firstname and middlename. A one-word name assigns
    ''' none of the three fields.
    ''' </summary>
    Friend Shared Sub SplitFullName(ByVal contact As ContactDS.ContactRow, ByVal fullname As String)
        If contact.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Company) Then
            contact.lastname = fullname
            Return
        End If

        Dim item As String = fullname.Trim
        Dim ispace As Integer = item.IndexOf(" ")
        ' The second space is searched after the first and then shifted back to an index in the
        ' full string. "Иванов Иван Иванович" gives ispace 6 and jspace 4+7=11.
        Dim jspace As Integer = item.Substring(ispace + 1).IndexOf(" ")
        If jspace <> -1 Then
            jspace = jspace + (ispace + 1)
        End If

        If ispace <> -1 Then
            contact.lastname = item.Substring(0, ispace)
            ' With two spaces, the firstname is the text between them: Substring(7, 11-6-1) is
            ' "Иван", and the middlename is everything after the second space. With one space, the
            ' rest of the string becomes the firstname.
            If jspace <> ispace AndAlso jspace <> -1 Then
                contact.firstname = item.Substring(ispace + 1, jspace - ispace - 1)
                contact.middlename = item.Substring(jspace + 1)
            Else
                contact.firstname = item.Substring(ispace + 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies a register record onto a contact row and returns warnings, each indented four spaces
    ''' and ending in a newline, or an empty string if there are none. Apart from the type and name,
    ''' columns are written only when the record's field is non-empty, so existing values survive
    ''' blank fields.
    ''' </summary>
    Friend Shared Function ApplyCreditorRecord(ByVal importdata As CreditorRecord, ByVal contactrow As ContactDS.ContactRow, ByVal create As Boolean) As String

        Dim result As New System.Text.StringBuilder

        ' Passport text longer than six characters marks a person; anything shorter, including
        ' empty, marks a company.
        If (importdata.PassportData <> String.Empty) AndAlso (importdata.PassportData.Length > 6) Then
            contactrow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        Else
            contactrow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
        End If
        ' This must follow the type assignment, because SplitFullName branches on type_id.
        ImportCreditorHelper.SplitFullName(contactrow, importdata.CreditorName)

        ' The missing-location warning applies only to companies and only when create is False.
        If (importdata.LegalAddress = String.Empty) And (contactrow.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)) And (Not create) Then
            result.Append("    Не указано место нахождения юридического лица.")
            result.Append(Environment.NewLine)
        End If

        If importdata.NoticeAddress = String.Empty Then
            result.Append("    Не указан адрес для почтовых отправлений.")
            result.Append(Environment.NewLine)
        End If

        ' Passport text is parsed even when it is too short to mark a person.
        If importdata.PassportData <> String.Empty Then
            Dim numberpassport As String = Common.Parser.GetNumberPassport(importdata.PassportData)
            Dim givenpassport As String = Common.Parser.GetGivenPassport(importdata.PassportData)
            Dim seriespassport As String = Common.Parser.GetSeriesPassport(importdata.PassportData)

            ' If the parser finds any of number, issuer or series, the passport type and all three
            ' parts are stored. Otherwise the raw text is quoted in the warning so it can be
            ' entered by hand.
            If (numberpassport <> String.Empty OrElse givenpassport <> String.Empty OrElse seriespassport <> String.Empty) Then
                DBCommon.SetDbValue(contactrow, "passport_id", Common.Util.FormatGuid(BO.AccountCategoryBO.PassportID), DBCommon.DBTypeEnum.Guid)
                DBCommon.SetDbValue(contactrow, "passport_number", numberpassport, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(contactrow, "passport_given", givenpassport, DBCommon.DBTypeEnum.String)
                DBCommon.SetDbValue(contactrow, "passport_series", seriespassport, DBCommon.DBTypeEnum.String)
            Else
                result.Append("    Паспортные данные не найдены или заполнены неправильно. Добавьте их вручную на форме свойств контрагента.")
                result.Append(Environment.NewLine)
                result.AppendFormat("    Паспортные данные из реестра: {0}", importdata.PassportData)
                result.Append(Environment.NewLine)
            End If
        End If

        ' The postal address fills the columns ending in 2 and also supplies the phone.
        If importdata.NoticeAddress <> String.Empty Then
            DBCommon.SetDbValue(contactrow, "post_index2", Common.Parser.GetPostIndex(importdata.NoticeAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "a_address2", Common.Parser.GetAddress(importdata.NoticeAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "city2", Common.Parser.GetCity(importdata.NoticeAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "region2", Common.Parser.GetRegion(importdata.NoticeAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "phone", Common.Parser.GetPhone(importdata.NoticeAddress), DBCommon.DBTypeEnum.String)
        End If

        If importdata.LegalAddress <> String.Empty Then
            DBCommon.SetDbValue(contactrow, "post_index", Common.Parser.GetPostIndex(importdata.LegalAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "a_address", Common.Parser.GetAddress(importdata.LegalAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "city", Common.Parser.GetCity(importdata.LegalAddress), DBCommon.DBTypeEnum.String)
            DBCommon.SetDbValue(contactrow, "region1", Common.Parser.GetRegion(importdata.LegalAddress), DBCommon.DBTypeEnum.String)
        End If

        If importdata.Director <> String.Empty Then
            DBCommon.SetDbValue(contactrow, "director", importdata.Director, DBCommon.DBTypeEnum.String)
        End If

        ' Bank details are kept as one free-text value, with the structured flag cleared.
        If importdata.BankDetails <> String.Empty Then
            contactrow.bank_requisites = importdata.BankDetails
            contactrow.bank_is_structured = False
        End If

        Return result.ToString
    End Function

End Class
End Namespace
