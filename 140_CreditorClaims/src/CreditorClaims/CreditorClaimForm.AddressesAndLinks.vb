' Builds the form's numbered item list and drives its address dialogs, help tooltips and the
' review, change and exclusion links. LoadClaimItems adds the items of the current claim, and
' LoadManagerItems appends pledged items from the manager's procedure. Both methods share the
' _itemListData field and the ItemList collection, and the second one continues the numbering that
' the first one left. The IExternalCreditor members pass addresses in and out as JSON strings,
' with Nothing meaning the dialog was cancelled. Each link handler opens a modal dialog that edits
' shared state (the claim row, _changeMark or _exclusion) and then rewrites the link caption from
' that state.
Imports System.Text
Imports System.Web.Script.Serialization
Imports OBVEVO.Common
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.ItemInfo
Imports OBVEVO.WebForms.AddressForm
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor

Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits Form
    Implements IExternalCreditor

#Region "Поля"

#End Region


#Region "Методы"

    ''' <summary>
    '''     Заполняет объекты ItemInfo по данным таблицы Имущество и обязательства при вводе нового требования
    ''' </summary>
    Private Sub LoadClaimItems()
        ' Items are numbered from 1 in the order the data set returns them, so the first row gets
        ' Номер 1.
        Dim itemCount As Integer = 0
        Dim ser As JavaScriptSerializer = New JavaScriptSerializer()
        ' The loaded rows are kept in the field as well as iterated here, because LoadManagerItems
        ' walks this same field when it does not reload it.
        _itemListData = ItemListBO.GetByClaimId(ClaimId)
        For Each row As ItemListDS.ItemListRow In _itemListData.ItemList
            itemCount += 1
            Dim id As Guid = row.item_id
            Dim groupName As String = row.g_name
            Dim description As String = String.Empty
            Dim price As Double = row.price_permanent
            Dim pType As String = row.name
            Dim parentId As Guid = row.group_id

            ' A user-defined group is classified by its parent system group, and a system group is
            ' classified by itself. For example, a custom group under Земельный_участок is
            ' described as real estate.
            If Not DBCommon.IsSystemGroup(row.group_id) Then
                parentId = ItemGroupBO.GetById(row.group_id).ItemGroup(0).parent_group_id
            End If
            'Недвижимость
            If parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Здание_сооружение).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Земельный_участок).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Жилое).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Помещение).ToString Then
                Dim emp As String = DBCommon.GetGuid(DBCommon.SystemItemGroups.None).ToString
                ' Real estate branch. The description is built from the inventory number, then the
                ' cadastral number, area and address found in the row's JSON. Each part after the
                ' first is prefixed with ", " and starts lowercase.
                If Not row.Isinventory_numberNull Then description = description & "Инв. № " & row.inventory_number
                If Not row.IsjsonNull Then
                    ' The JSON is read only when it is present. A row without JSON can still get
                    ' the inventory-number part.
                    Dim reinfo As RealEstateInfo = ser.Deserialize(Of RealEstateInfo)(row.json)
                    'Cадастровый номер объекта
                    If Not String.IsNullOrEmpty(reinfo.KadastrNumber) Then
                        ' Worked example: inventory 12 and cadastral 77:01 give "Инв. № 12,
                        ' кадастровый № 77:01". With no inventory number the same input gives
                        ' "Кадастровый № 77:01".
                        description += IIf(description = "", "Кадастровый № " & reinfo.KadastrNumber, ", кадастровый № " & reinfo.KadastrNumber)
                    End If
                    'Площадь объекта
                    If reinfo.SquareObject <> 0 Then
                        ' An area of 0 is treated as unknown and left out of the description.
                        Dim squareStr As String = reinfo.SquareObject.ToString & " кв. м."
                        description += IIf(description = "", "Площадь " & squareStr, ", площадь " & squareStr)
                    End If
                    If Not String.IsNullOrEmpty(reinfo.Address) Then
                        description += IIf(description = "", reinfo.Address.ToString, ", " & reinfo.Address.ToString)
                    End If
                End If
            ElseIf parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Транспорт_легковой).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Airplanes).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Вода_надводная).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Safes).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Спецтехника).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Equipment).ToString OrElse parentId.ToString = DBCommon.GetGuid(DBCommon.SystemItemGroups.Самоходные_машины_и_прицепы_к_ним_Прочее).ToString Then
                ' Vehicle and equipment branch. It appends the inventory number, then the year of
                ' manufacture, then the quantity followed by the row's valuta text as its unit.
                If Not row.Isinventory_numberNull Then description = description & "Инв. № " & row.inventory_number
                If Not row.Ismade_yearNull Then description += IIf(description = "", "Год выпуска: " & row.made_year.ToString(), ", год выпуска: " & row.made_year.ToString())
                If Not row.IsquantityNull Then
                    Dim quantityStr As String = row.quantity.ToString & " " & row.valuta
                    description += IIf(description = "", quantityStr, ", " & quantityStr)
                End If
            End If

            ' Rows whose group falls in neither list get an empty description but are still added
            ' and numbered.
            Dim info As New ItemInfo
            info.Номер = itemCount
            info.Наименование = pType
            info.Группа = groupName
            info.Сумма = price
            info.Описание = description
            ItemList.Add(info)
        Next
    End Sub

    ''' <summary>
    '''     Заполняет объекты ItemInfo по данным таблицы Имущество и обязательства при просмотре процедуры
    ''' </summary>
    Private Sub LoadManagerItems()
        ' Numbering starts after the entries already in ItemList. If three claim items were
        ' loaded, the first pledged item here gets 4.
        Dim itemCount As Integer = ItemList.Count
        Dim ser As JavaScriptSerializer = New JavaScriptSerializer()

        If ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
                ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
                ManagerProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) _
        Then
            ' Only these three procedure types reload the rows for ClaimId2. For any other type,
            ' the loop walks whatever _itemListData already holds.
            _itemListData = ItemListBO.GetByManprocIdAndisPersonal(ClaimId2)
        End If

        For Each row As ItemListDS.ItemListRow In _itemListData.ItemList
            ' Rows without JSON cannot carry a mortgagee and are skipped without taking a number.
            If row.IsjsonNull Then
                Continue For
            End If
            ' JavaScriptSerializer turns nested JSON objects into Dictionary(Of String, Object),
            ' which is what the "mortgagee" and "address" lookups below rely on.
            Dim rowJson As Dictionary(Of String, Object) = ser.Deserialize(Of Dictionary(Of String, Object))(row.json)
            If rowJson Is Nothing OrElse Not rowJson.ContainsKey("mortgagee") Then
                Continue For
            End If

            Dim mortgagee As Dictionary(Of String, Object) = rowJson("mortgagee")

            ' Only items pledged to this claim are kept. The stored claimId must equal
            ' ClaimId.ToString exactly, so the Guid must be in lowercase hyphenated form.
            If Not mortgagee.ContainsKey("claimId") OrElse
               Not mortgagee("claimId").Equals(ClaimId.ToString) Then
                Continue For
            End If

            ' The counter advances only after every filter has passed, so the numbers stay
            ' consecutive.
            itemCount += 1
            Dim id As Guid = row.item_id
            Dim groupName As String = row.g_name
            Dim description As String = String.Empty
            ' The manager's price is used here, unlike price_permanent in LoadClaimItems.
            Dim price As Double = row.price_manager
            Dim pType As String = row.name

            ' The group id is matched as a string against each system personal group. The first
            ' group that matches decides which JSON keys make up the description.
            Select Case row.group_id.ToString
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty).ToString
                    ' For immovable property the address text comes first, then the cadastral
                    ' number and area, joined with ", " in the same way as in LoadClaimItems.
                    If rowJson.ContainsKey("address") Then
                        Dim addressJson As Dictionary(Of String, Object) = rowJson("address")
                        If Not addressJson("text").Equals(String.Empty) Then
                            description += addressJson("text")
                        End If
                    End If
                    'Кадастровый номер объекта
                    If rowJson.ContainsKey("kadastr_number") AndAlso Not rowJson("kadastr_number").Equals(String.Empty) Then
                        description += IIf(description = "", "Кадастровый № " + rowJson("kadastr_number"), ", кадастровый № " + rowJson("kadastr_number"))
                    End If
                    'Площадь объекта
                    If rowJson.ContainsKey("area") AndAlso Not rowJson("area").Equals(String.Empty) Then
                        description += IIf(description = "", "Площадь " + rowJson("area"), ", площадь " + rowJson("area"))
                    End If
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MovableProperty).ToString
                    ' vehicleType stays 0 when the JSON has no "type". In that case neither the
                    ' color branch nor the registration-number branch below can run.
                    Dim vehicleType As Integer

                    'Марка
                    If rowJson.ContainsKey("marka") AndAlso Not rowJson("marka").Equals(String.Empty) Then
                        description += rowJson("marka")
                    End If
                    'Модель
                    If rowJson.ContainsKey("model") AndAlso Not rowJson("model").Equals(String.Empty) Then
                        description += IIf(description = "", rowJson("model"), ", " + rowJson("model"))
                    End If
                    'Тип ТС
                    If rowJson.ContainsKey("type") Then
                        ' The type is read as text and converted to an integer. Types 4 and 5 add
                        ' the color and skip the registration number, and every other type does
                        ' the reverse.
                        vehicleType = CInt(rowJson("type").ToString)
                        'Цвет
                        If vehicleType = 5 OrElse vehicleType = 4 Then
                            If rowJson.ContainsKey("color") AndAlso Not rowJson("color").Equals(String.Empty) Then
                                description += IIf(description = "", rowJson("color"), ", " + rowJson("color"))
                            End If
                        End If
                    End If
                    'Номер кузова
                    If rowJson.ContainsKey("identification_number") AndAlso Not rowJson("identification_number").Equals(String.Empty) Then
                        description += IIf(description = "", "VIN " + rowJson("identification_number"), ", VIN " + rowJson("identification_number"))
                    End If
                    'Гос. номер
                    If rowJson.ContainsKey("type") AndAlso vehicleType <> 5 AndAlso vehicleType <> 4 Then
                        ' The registration number is appended only when a type is present and is
                        ' neither 4 nor 5.
                        If rowJson.ContainsKey("gos_number") AndAlso Not rowJson("gos_number").Equals(String.Empty) Then
                            description += IIf(description = "", rowJson("gos_number"), ", " + rowJson("gos_number"))
                        End If
                    End If
                    'Год выпуска
                    If rowJson.ContainsKey("year") AndAlso Not rowJson("year").Equals(String.Empty) Then
                        ' Example: marka "X", model "Y", type 1, VIN "Z" and year 2010 give "X, Y,
                        ' VIN Z, год выпуска: 2010", with the registration number between VIN and
                        ' year when it is present.
                        description += IIf(description = "", "Год выпуска: " + rowJson("year"), ", год выпуска: " + rowJson("year"))
                    End If
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities).ToString
                    ' For this group the "name" value always opens the description. The nominal
                    ' value and share count follow, each with its unit suffix.
                    description += rowJson("name")
                    'Номинальная стоимость доли
                    If rowJson.ContainsKey("proportion_nominal") AndAlso Not rowJson("proportion_nominal").Equals(String.Empty) Then
                        description += IIf(description = "", rowJson("proportion_nominal") + " руб.", ", " + rowJson("proportion_nominal") + " руб.")
                    End If
                    'Количество акций
                    If rowJson.ContainsKey("proportion_stock") AndAlso Not rowJson("proportion_stock").Equals(String.Empty) Then
                        description += IIf(description = "", rowJson("proportion_stock") + " шт.", ", " + rowJson("proportion_stock") + " шт.")
                    End If
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ValuableProperty).ToString
                    'Лицо, выпустившее корпоративные облигации
                    If rowJson.ContainsKey("person_released_security") AndAlso Not rowJson("person_released_security").Equals(String.Empty) Then
                        ' The issuer comes first, then "номинал … руб." and "количество … шт.",
                        ' with the capitalised form used when no earlier part exists.
                        description += rowJson("person_released_security")
                    End If
                    'Номинал ценной бумаги
                    If rowJson.ContainsKey("nominal") AndAlso Not rowJson("nominal").Equals(String.Empty) Then
                        description += IIf(description = "", "Номинал " + rowJson("nominal") + " руб.", ", номинал " + rowJson("nominal") + " руб.")
                    End If
                    'Количество ценных бумаг
                    If rowJson.ContainsKey("total") AndAlso Not rowJson("total").Equals(String.Empty) Then
                        description += IIf(description = "", "Количество " + rowJson("total") + " шт.", ", количество " + rowJson("total") + " шт.")
                    End If
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Shares).ToString
                    'Адрес доли
                    If rowJson.ContainsKey("address") Then
                        ' Only the address text is used for shares, and it is skipped when the key
                        ' is absent or empty.
                        Dim addressJson As Dictionary(Of String, Object) = rowJson("address")
                        If addressJson.ContainsKey("text") AndAlso Not addressJson("text").Equals(String.Empty) Then
                            description += addressJson("text")
                        End If
                    End If
                Case DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MeansOfIndividualization).ToString
                    'Суть права
                    If rowJson.ContainsKey("name") AndAlso Not rowJson("name").Equals(String.Empty) Then
                        ' The right's name is followed by its cost in rubles.
                        description += rowJson("name")
                    End If
                    'Стоимость
                    If rowJson.ContainsKey("cost") AndAlso Not rowJson("cost").Equals(String.Empty) Then
                        description += IIf(description = "", rowJson("cost") + " руб.", ", " + rowJson("cost") + " руб.")
                    End If
                Case Else
                    ' Any other group falls back to the address text. It is left empty when no
                    ' address is stored.
                    If rowJson.ContainsKey("address") Then
                        Dim addressJson As Dictionary(Of String, Object) = rowJson("address")
                        If addressJson.ContainsKey("text") AndAlso Not addressJson("text").Equals(String.Empty) Then
                            description += addressJson("text")
                        End If
                    End If
            End Select
            ' The entry is appended after the claim items, so one list shows both sets with
            ' continuous numbering.
            Dim info As New ItemInfo
            info.Номер = itemCount
            info.Наименование = pType
            info.Группа = groupName
            info.Сумма = price
            info.Описание = description
            ItemList.Add(info)
        Next
    End Sub

    ''' <summary>
    '''     Очищает управляющие символы в строке
    ''' </summary>
    ''' <param name="sender">Текстовое поле</param>
    ''' <param name="e"></param>
    Private Sub CleanControlChars(ByVal sender As Object, ByVal e As EventArgs) Handles txtClaimDocumentNumber.TextChanged
        ' The current text is copied into a local, passed to the helper, and the local is written
        ' back to the same text box that raised the event.
        Dim cleaned = DirectCast(sender, TextBox).Text
        StringUtils.ClearControlCharInString(cleaned)
        DirectCast(sender, TextBox).Text = cleaned
    End Sub

    ''' <summary>
    '''     Открывает форму ввода адреса
    ''' </summary>
    ''' <param name="sourceAddress">Объект с адресом</param>
    ''' <param name="isPost"></param>
    ''' <returns>иъем json c адресс</returns>
    Private Function OpenAddressDialog(ByVal sourceAddress As Address, Optional ByVal isPost As Boolean = False) As String
        ' The country section is shown and address validation is turned off, so the dialog accepts
        ' incomplete addresses.
        Dim _validetor As AddressOptions = New AddressOptions With {.ShowCountrySection = True, .ValidateAddress = False}
        Dim dialog = New FormAddress(sourceAddress, _validetor)
        ' Only the title changes between a postal address and a location address, and the dialog
        ' itself is the same.
        If isPost Then
            dialog.Text = "Адрес для почтовых уведомлений"
        Else
            dialog.Text = "Адрес местонахождения"
        End If

        ' On OK the edited address is serialized with Newtonsoft.Json. On any other result Nothing
        ' is returned, which callers must read as "no change".
        If dialog.ShowDialog(Me) = DialogResult.OK Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(dialog.Address)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    '''     Открывает форму ввода адреса фактического местонахождения
    ''' </summary>
    ''' <returns>иъем json c адресс</returns>
    Public Function OpenFactAddressForm(ByVal addressJson As String) As String Implements IExternalCreditor.OpenFactAddressForm
        ' The incoming JSON is turned into an Address so the dialog opens pre-filled. The result
        ' comes back as JSON, or as Nothing on cancel.
        Dim adress = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Address)(addressJson)
        Return OpenAddressDialog(adress)
    End Function

    ''' <summary>
    '''     Открывает форму ввода адреса почтового
    ''' </summary>
    ''' <returns>иъем json c адресс</returns>
    Public Function OpenPostAddressForm(ByVal addressJson As String) As String Implements IExternalCreditor.OpenPostAddressForm
        ' Same as OpenFactAddressForm, but isPost = True gives the dialog the postal-address
        ' title.
        Dim adress = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Address)(addressJson)
        Return OpenAddressDialog(adress, True)
    End Function

    ''' <summary>
    '''     парсер адреса
    ''' </summary>
    ''' <param name="fullAddressJson">json c адресс</param>
    ''' <returns>json c адресс</returns>
    Public Function ParseMimelioAddress(ByVal fullAddressJson As String) As String Implements IExternalCreditor.ParseMimelioAddress
        ' fullAddressJson must be a quoted JSON string. DeserializeObject then returns its text, which CStr
        ' passes to the parser. A JSON object would not convert to String.
        Dim obj = Newtonsoft.Json.JsonConvert.DeserializeObject(fullAddressJson)
        Dim parsedAddress = ContactMapper.ParseAddress(CStr(obj))
        ' The parsed structure is sent back as a JSON string, matching the string-in, string-out
        ' contract of the other address members.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(parsedAddress)
    End Function

    ''' <summary>
    '''     Подсказка при клике по полю
    ''' </summary>
    ''' <param name="sender">Объект с подсказкой</param>
    ''' <param name="e"></param>
    Private Sub ShowHelpTooltipOnClick(sender As Object, e As MouseEventArgs) Handles pbClaimDateHelp.MouseClick
        If e.Button = MouseButtons.Left Then ' Only in case of left mouse click
            Dim ctrl = TryCast(sender, Control)
            If ctrl IsNot Nothing Then
                Dim tipText = ttHelp.GetToolTip(ctrl)
                If Not String.IsNullOrEmpty(tipText) Then
                    ' Any tooltip already shown for the form is hidden first, so only one help
                    ' balloon is visible at a time.
                    ttHelp.Hide(Me)
                    ' The tip appears 10 pixels right of and below the click point and stays for
                    ' 10000 ms, which is 10 seconds.
                    ttHelp.Show(tipText, ctrl, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    '''     Подсказка при окончании наведения курсора
    ''' </summary>
    ''' <param name="sender">Объект с подсказкой</param>
    ''' <param name="e"></param>
    Private Sub HideHelpTooltip(sender As Object, e As EventArgs) Handles pbClaimDateHelp.MouseLeave
        ' Leaving the help icon hides the tip whether it was opened by hovering or by clicking.
        ttHelp.Hide(pbClaimDateHelp)
    End Sub

    ''' <summary>
    '''     Подсказка при наведении курсора
    ''' </summary>
    ''' <param name="sender">Объект с подсказкой</param>
    ''' <param name="e"></param>
    Private Sub ShowHelpTooltip(sender As Object, e As EventArgs) Handles pbClaimDateHelp.MouseHover
        Dim ctrl = TryCast(sender, Control)
        If ctrl IsNot Nothing Then
            Dim tipText = ttHelp.GetToolTip(ctrl)
            If Not String.IsNullOrEmpty(tipText) Then
                ttHelp.Hide(Me)
                ' Hovering shows the same text as a click, but with the default position and
                ' duration.
                ttHelp.Show(tipText, ctrl)
            End If
        End If
    End Sub

    ''' <summary>
    '''     Открыть форму отзыва/возражения требования
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnReviewLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles lnkReview.LinkClicked

        ' The dialog edits the claim row returned by GetClaimRow, and the code below reads its
        ' values back from that row.
        Dim dialog As New StatedClaimForm(GetClaimRow)

        If dialog.ShowDialog = DialogResult.OK Then
            ' The stated amount is copied into the ruble and kopeck boxes only when one is set and
            ' the include box is unchecked.
            If Not GetClaimRow.Isstated_claim_amountNull AndAlso Not cbInclude.Checked Then
                SplitSumToRublesAndKopecks(Convert.ToDouble(GetClaimRow.stated_claim_amount), txtClaimSumRub.Text, txtClaimSumKop.Text)
            End If

            ' The link caption is rebuilt from the row, so it reflects whatever the dialog saved.
            UpdateReviewText(GetClaimRow)
        End If
    End Sub

    ''' <summary>
    '''     Показать отзыв/возражения на требование
    ''' </summary>
    ''' <param name="row"></param>
    Private Sub UpdateReviewText(ByVal row As CreditorRegistryDS.CreditorClaimRow)
        ' With no row the caption is left as it is.
        If (row Is Nothing) Then
            Return
        End If
        Dim receivedString As String = String.Empty

        ' The date prefix is used only by the "review sent" and "objections sent" captions, and it
        ' is formatted with the current culture's short date.
        If Not row.Isdate_review_sentNull Then
            receivedString = row.date_review_sent.ToShortDateString & " г. "
        End If

        Dim sb As New StringBuilder()
        ' A null flag and a value of 0 both show the prompt. Other values outside 1 and 2 add no
        ' text, so the caption then holds at most the amount part.
        If row.Isreview_sentNull Then
            sb.Append("Кликните, чтобы указать отметку об отзыве/возражении на требование")
        Else
            Select Case row.review_sent
                Case 0
                    sb.Append("Кликните, чтобы указать отметку об отзыве/возражении на требование")
                Case 1
                    sb.AppendFormat("{0}{1}", receivedString, "направлен ОТЗЫВ на требование")
                Case 2
                    sb.AppendFormat("{0}{1}", receivedString, "направлены ВОЗРАЖЕНИЯ на требование")
            End Select
        End If

        ' The amount is appended in every case, even after the prompt. With the flag set to 1 and
        ' an amount of 1500, the caption reads "<date> г. направлен ОТЗЫВ на требование в размере
        ' 1500.00 руб.", with group and decimal separators taken from the current culture.
        If Not row.Isstated_claim_amountNull Then
            sb.AppendFormat(" в размере {0:#,#0.00} руб.", row.stated_claim_amount)
        End If

        lnkReview.Text = sb.ToString
    End Sub

    ''' <summary>
    '''     Открыть форму отметок об изменении
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnChangesLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles linkMakingChanges.LinkClicked

        ' The dialog edits the shared _changeMark object in place, and the checks below compare
        ' that object with the first claim row.
        Dim dialog As New MarkChangeForm(_changeMark, GetShortManagerName)
        If dialog.ShowDialog() = DialogResult.OK Then
            ' AndAlso binds tighter than OrElse. The archive controls are refreshed when the
            ' archive flag differs, or the stored save date exists and its short-date text
            ' differs, or the note differs. A new date alone does not count when the row has no
            ' stored date.
            If _creditorRegistryData.CreditorClaim(0).is_archive <> _changeMark.ЯвляетсяАрхивной OrElse
                (Not _creditorRegistryData.CreditorClaim(0).Issave_changed_dateNull AndAlso
                    _creditorRegistryData.CreditorClaim(0).save_changed_date.ToShortDateString <> _changeMark.ДатаВнесенияИзменений OrElse
                    _creditorRegistryData.CreditorClaim(0).note <> _changeMark.ОтметкаОбИзмененииТребования) Then
                UpdateArchiveControls()
            End If
            ' The caption shows the note form when the record is archived, or a change date is
            ' set, or a note is present. With only the archive flag set, it shows the prefix with
            ' an empty note.
            UpdateChangesText(_changeMark.ЯвляетсяАрхивной OrElse
                            Not String.IsNullOrEmpty(_changeMark.ДатаВнесенияИзменений) OrElse
                            Not String.IsNullOrEmpty(_changeMark.ОтметкаОбИзмененииТребования))
            ' Link states are refreshed last, after the archive controls and caption reflect the
            ' edited mark.
            RefreshLinkStates()
        End If
    End Sub

    ''' <summary>
    '''     Открыть форму отметки об исключении требования из реестра
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnExclusionLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) _
        Handles linkExclusionOfRequirement.LinkClicked

        ' ExclusionForm edits the shared _exclusion object. Nothing is refreshed when the dialog
        ' is cancelled.
        Dim dialog As New ExclusionForm(_exclusion)
        If dialog.ShowDialog() = DialogResult.OK Then
            ' The caption is rewritten first, and then the inclusion link state is updated from
            ' the same exclusion data.
            UpdateExclusionText()
            UpdateInclusionLinkState()
        End If
    End Sub

    ''' <summary>
    '''     Подсветка для отметки об исключении из реестра
    ''' </summary>
    Private Sub UpdateExclusionText()
        ' When the claim is excluded, the caption shows the stored exclusion date and reason as
        ' they are. Otherwise it shows the prompt to exclude.
        If (_exclusion.ТребованиеИсключено) Then
            linkExclusionOfRequirement.Text = String.Format("Исключено из реестра {0}, основание {1}",
                _exclusion.ДатаИсключения, _exclusion.ОснованиеИсключения)
        Else
            linkExclusionOfRequirement.Text = "Кликните, чтобы исключить требование из реестра кредиторов"
        End If
    End Sub

    ''' <summary>
    '''     Подсветка для отметки об изменении
    ''' </summary>
    Private Sub UpdateChangesText(ByVal hasChangeNote As Boolean)
        ' The flag comes from the caller, and the text after the prefix is always the current note
        ' of _changeMark, even when that note is empty.
        If (hasChangeNote) Then
            linkMakingChanges.Text = "Отметка об изменении " & _changeMark.ОтметкаОбИзмененииТребования
        Else
            linkMakingChanges.Text = "Кликните, чтобы сохранить запись об изменении"
        End If
    End Sub

#End Region

End Class
End Namespace
