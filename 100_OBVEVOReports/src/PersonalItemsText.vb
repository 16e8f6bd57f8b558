' Writes one procedure's personal property items to a temporary HTML file as headed bullet lists,
' one list per property group. GenerateHtml loads the items and rebuilds each one from its JSON
' with PropertyItemFactory. It groups the items by group id and resolves each group's name.
' GetItemText then picks the GetPropertyText overload that turns each item into one line, and
' WriteSimpleGroup writes the header and the list. Groups with a nonzero system group code are
' written first, in ascending id order. Groups with code 0 are held in a SortedList and written
' afterwards, sorted by name.
Imports System.Text
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
Imports OBVEVO.Reports.CS.ReportLib
Imports GARTARO.PersonalProperty.Core

Public Class PersonalItemsText

    ''' <summary>
    ''' Shared by all instances; it is used only to report group ids whose name cannot be resolved.
    ''' </summary>
    Private Shared log As ILog = LogManager.GetLogger(GetType(PersonalItemsText))

    ''' <summary>
    ''' Loaded on the first name lookup that DBCommon cannot answer, then reused for the rest of
    ''' this instance's life without being reloaded.
    ''' </summary>
    Private ds As ItemGroupDS = Nothing

    ''' <summary>
    ''' GetTextFromStructure drops any field value that, once trimmed, equals one of these units.
    ''' For example, an empty Area makes " кв.м", which trims to "кв.м" and is skipped, so no field
    ''' is written with only a unit and no value.
    ''' </summary>
    Private ReadOnly currencyUnits As String() = {"руб.", "шт.", "кв.м", "кг"}


    ''' <summary>
    ''' Returns Nothing when the procedure has no personal items. By then the writer has already
    ''' created the file, and it is left with no content.
    ''' </summary>
    Public Function GenerateHtml(manprocId As Guid) As TempHtmlData

        Dim dirTemp As String = Settings.Instance.TempFolder
        ' The GUID in the name keeps files from separate calls, or concurrent ones, from
        ' overwriting each other in the shared temp folder.
        Dim nameProtocolRtf As String = $"personalItems_temp_{Guid.NewGuid.ToString()}.html"
        Dim fileNameHtmlProtocol As String = System.IO.Path.Combine(dirTemp, nameProtocolRtf)

        ' Returning from inside the Using block disposes the writer first, so the file is flushed
        ' and closed before the caller receives its path.
        Using writer = New System.IO.StreamWriter(fileNameHtmlProtocol, False, System.Text.Encoding.UTF8, 65536)

            Dim personalItems = ItemListBO.GetByManprocIdAndisPersonal(manprocId)

            If personalItems.ItemList.Any Then

                ' This Select is lazy, so the JSON is rebuilt while GroupBy enumerates it. GroupId
                ' is set from the database row, so grouping follows the row and not whatever the
                ' JSON carries.
                Dim personalProperty = personalItems.ItemList.Select(Function(item)
                                                                         Dim propertyItem = PropertyItemFactory.Create(item.json, item.group_id)
                                                                         propertyItem.GroupId = item.group_id

                                                                         Return propertyItem

                                                                     End Function)

                writer.WriteLine("<html>")
                writer.WriteLine("  <body>")

                Dim systemGroupText As New SortedList(Of String, IEnumerable(Of String))

                For Each propertyGroup In personalProperty.GroupBy(Function(x) x.GroupId).OrderBy(Function(x) x.Key)

                    ' This one code decides two things: which GetPropertyText overload formats the
                    ' items, and whether the group is written now or held back in the sorted
                    ' custom list.
                    Dim personalItemTypeEnums = DBCommon.GetPersonalItemGroup(propertyGroup.Key)
                    Dim groupName = GetPersonalItemGroupNameHelper(propertyGroup.Key)

                    ' When a group's name cannot be resolved, the whole group and all its items
                    ' are left out of the output, with only a log entry.
                    If String.IsNullOrEmpty(groupName) Then

                        PersonalItemsText.log.Error($"Не найдена группа имущества гражданина с идентификатором: {propertyGroup.Key}")

                        Continue For

                    End If

                    ' The returned sequence is lazy. WriteSimpleGroup enumerates it twice (All,
                    ' then Where), so each overload runs twice per item. Its in-place trimming and
                    ' IsSold assignment give the same values on the second pass.
                    Dim itemsText = GetItemText(personalItemTypeEnums, propertyGroup)

                    If personalItemTypeEnums <> 0 Then

                        WriteSimpleGroup(writer, groupName, itemsText)

                    Else

                        ' SortedList.Add throws ArgumentException on a duplicate key. Two
                        ' different custom group ids that resolve to the same name would therefore
                        ' stop generation here.
                        systemGroupText.Add(groupName, itemsText)

                    End If

                Next

                ' Custom groups come out after every system group, in the SortedList's key order,
                ' which is by group name.
                For Each item In systemGroupText
                    WriteSimpleGroup(writer, item.Key, item.Value)
                Next

                writer.WriteLine("  </body>")
                writer.WriteLine("</html>")

                Dim result = New TempHtmlData(fileNameHtmlProtocol)
                Return result
            End If
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the system group name first. Only on a null or whitespace result does it search the
    ''' cached custom groups by id. If neither source matches, the empty result makes the caller
    ''' skip the group.
    ''' </summary>
    Private Function GetPersonalItemGroupNameHelper(group_id As Guid) As String

        Dim item_group_id_local As Guid = group_id
        Dim result As String = DBCommon.GetPersonalItemGroupName(item_group_id_local)

        If String.IsNullOrWhiteSpace(result) Then

            If ds Is Nothing Then

                ds = ItemGroupBO.GetCustomGroupForPhysicList()

            End If

            Dim item_group As ItemGroupDS.ItemGroupRow = ds.ItemGroup.FirstOrDefault(Function(m) m.group_id = item_group_id_local)

            If item_group IsNot Nothing Then

                result = item_group.name

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Cast checks types only when the result is enumerated, so an item of the wrong class throws
    ''' InvalidCastException inside WriteSimpleGroup, not here. Every code not listed, including 0,
    ''' is treated as CustomItem.
    ''' </summary>
    Private Function GetItemText(personalItemTypeEnums As SystemPersonalItemGroups, propertyGroup As IEnumerable(Of BasePropertyItem)) As IEnumerable(Of String)
        Dim itemsText As IEnumerable(Of String)

        Select Case personalItemTypeEnums
            Case SystemPersonalItemGroups.ImmovableProperty
                itemsText = propertyGroup.Cast(Of ImmovableItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.MovableProperty
                itemsText = propertyGroup.Cast(Of MovableItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.Cash
                itemsText = propertyGroup.Cast(Of AccountItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.Shares
                itemsText = propertyGroup.Cast(Of SharesItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.OtherSecurities
                itemsText = propertyGroup.Cast(Of OtherSecuritiesItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.ValuableProperty
                itemsText = propertyGroup.Cast(Of ValueableItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.Receivables
                itemsText = propertyGroup.Cast(Of DebtorsDebtItem).Select(AddressOf GetPropertyText)

            Case SystemPersonalItemGroups.MeansOfIndividualization
                itemsText = propertyGroup.Cast(Of MeansItem).Select(AddressOf GetPropertyText)

            Case Else
                itemsText = propertyGroup.Cast(Of CustomItem).Select(AddressOf GetPropertyText)
        End Select
        Return itemsText
    End Function

    Private Sub WriteSimpleGroup(writer As System.IO.TextWriter, groupName As String, itemsText As IEnumerable(Of String))
        ' An empty sequence also satisfies All, so a group whose items all produce empty text gets
        ' no header and no list.
        If itemsText.All(AddressOf String.IsNullOrEmpty) Then Exit Sub

        ' Group names and item lines are HTML-encoded, so characters such as < or & in
        ' user-entered text come out as literal text.
        writer.WriteLine($"<div>{System.Net.WebUtility.HtmlEncode(groupName)}:</div>")
        writer.WriteLine($"<ul>")
        For Each value In itemsText.Where(Function(x) Not String.IsNullOrEmpty(x))
            writer.WriteLine($"<li>{System.Net.WebUtility.HtmlEncode(value)}</li>")
        Next

        writer.WriteLine($"</ul>")
    End Sub

#Region "Управление текстом"
    ''' <summary>
    ''' Returns the trimmed text, or String.Empty for Nothing or whitespace. Callers can therefore
    ''' test the result with IsNullOrEmpty alone.
    ''' </summary>
    Private Function GetText(text As String) As String
        text = text?.Trim

        If Not String.IsNullOrWhiteSpace(text) Then
            Return text
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Produces "general, key value, key value." with the trailing period always added. Example:
    ''' name "Квартира" with only "площадь:" → "45 кв.м" gives "Квартира, площадь: 45 кв.м.". If
    ''' every part is empty, the result is "." alone, which is not empty and is still listed.
    ''' </summary>
    Private Function GetTextFromStructure(general_text As String, fields As IEnumerable(Of KeyValuePair(Of String, String)),
                                           Optional splitter As String = " ") As String
        Dim text As New StringBuilder
        general_text = GetText(general_text)
        If Not String.IsNullOrEmpty(general_text) Then
            text.Append(general_text)
        End If

        For Each field In fields
            Dim value = GetText(field.Value)

            If String.IsNullOrEmpty(value) Then Continue For

            If currencyUnits.Contains(value.Trim()) Then Continue For

            If text.Length > 0 Then
                text.Append(", ")
            End If
            text.Append($"{field.Key}{splitter}{value}")
        Next

        text.Append(".")

        Return text.ToString
    End Function
#End Region


    ''' <summary>
    ''' The Area unit is added before the empty check. A missing area becomes just the unit, which
    ''' the currencyUnits filter then removes.
    ''' </summary>
    Private Function GetPropertyText(propertyItem As ImmovableItem) As String

        Dim fields = New Dictionary(Of String, String) From {
                {"площадь:", $"{propertyItem.Area} кв.м"},
                {"назначение:", propertyItem.Category},
                {"адрес (местонахождение):", propertyItem.Address?.FullAddress},
                {"кадастровый (условный) номер:", propertyItem.CadastralNumber}
            }

        Return GetTextFromStructure(propertyItem.Name, fields) & GetTextHelper(propertyItem)
    End Function

    Private Function GetPropertyText(propertyItem As MovableItem) As String

        Dim fields = New Dictionary(Of String, String) From {
                {"марка:", propertyItem.VehicleBrand},
                {"модель:", propertyItem.VehicleModel},
                {"год изготовления:", propertyItem.MadeYear},
                {"цвет:", propertyItem.Color}
            }

        ' Item types "4", "5" and "6" get one generic identification number. Every other type gets
        ' separate VIN, ПТС and г/н fields.
        If propertyItem.ItemType = "4" OrElse propertyItem.ItemType = "5" OrElse propertyItem.ItemType = "6" Then
            fields.Add("идентификационный номер:", propertyItem.VehicleNumber)
        Else
            fields.Add("VIN:", propertyItem.VehicleNumber)
            fields.Add("ПТС:", propertyItem.VehiclePassport)
            fields.Add("г/н:", propertyItem.GosRegNumber)
        End If

        fields.Add("изготовитель (страна):", propertyItem.ManufacturerContry)
        fields.Add("модель двигателя:", propertyItem.EngineModel)
        fields.Add("тип двигателя:", propertyItem.EngineType)
        fields.Add("двигатель №:", propertyItem.EngineNumber)
        fields.Add("мощность двигателя, л. с. (кВт):", propertyItem.EnginePower)
        fields.Add("рабочий объем двигателя, куб. см:", propertyItem.EngineVolume)
        fields.Add("шасси (рама) №:", propertyItem.ChassisNumber)
        fields.Add("кузов №:", propertyItem.BodyNumber)
        fields.Add("экологический класс:", propertyItem.EcologicalClass)
        ' An empty mass becomes " кг", which trims to "кг", matches currencyUnits and is dropped,
        ' so no bare unit is printed.
        fields.Add("разрешенная максимальная масса:", propertyItem.MaxMassa & " кг")
        fields.Add("масса без нагрузки:", propertyItem.Massa & " кг")
        fields.Add("организация-изготовитель ТС:", propertyItem.ManufacturerOrganization)

        Return GetTextFromStructure(propertyItem.Name, fields) & GetTextHelper(propertyItem)
    End Function

    ''' <summary>
    ''' Subgroup 0 formats an account line and any other subgroup formats cash on hand. Both
    ''' branches write the trimmed values back onto the item. Example account: number "  40817 ",
    ''' name "Банк" → "Cчет 40817, Банк" plus the status suffixes.
    ''' </summary>
    Private Function GetPropertyText(propertyItem As AccountItem) As String
        Dim items As New List(Of String)

        If propertyItem.AccountItemSubGroup = 0 Then
            propertyItem.AccountNumber = GetText(propertyItem.AccountNumber)
            ' An account number of "-1" is left out just like an empty one.
            If Not String.IsNullOrEmpty(propertyItem.AccountNumber) AndAlso propertyItem.AccountNumber <> "-1" Then
                items.Add("Cчет " & propertyItem.AccountNumber)
            End If
            propertyItem.Name = GetText(propertyItem.Name)
            If Not String.IsNullOrEmpty(propertyItem.Name) Then
                items.Add(propertyItem.Name)
            End If
            propertyItem.Description = GetText(propertyItem.Description)
            If Not String.IsNullOrEmpty(propertyItem.Description) Then
                items.Add(propertyItem.Description)
            End If
            Return String.Join(", ", items) & GetTextHelper(propertyItem)
        Else
            propertyItem.Balance = GetText(propertyItem.Balance)
            If Not String.IsNullOrEmpty(propertyItem.Balance) Then
                items.Add("Наличные денежные средства в размере " & propertyItem.Balance)
            Else
                ' Cash with no balance returns an empty string with no status suffix, so the item
                ' does not appear in the list.
                Return String.Empty
            End If
            propertyItem.CurrencyName = GetText(propertyItem.CurrencyName)
            If Not String.IsNullOrEmpty(propertyItem.CurrencyName) Then
                items.Add(propertyItem.CurrencyName)
            End If
            Return String.Join(" ", items) & GetTextHelper(propertyItem)
        End If
    End Function

    Private Function GetPropertyText(propertyItem As SharesItem) As String

        Dim items As New List(Of String)

        ' The form of incorporation comes first and is followed by the name. The joined result is
        ' passed in as the general text of GetTextFromStructure.
        Dim common = GetText(propertyItem.GetFormIncorporationText)
        If Not String.IsNullOrEmpty(common) Then
            items.Add(common)
        End If

        Dim name = GetText(propertyItem.Name)
        Dim short_name = GetText(propertyItem.ShortName)

        ' When both names are present they are combined as "Name (ShortName)". When only one is
        ' present, that one is used on its own.
        If Not String.IsNullOrEmpty(name) AndAlso Not String.IsNullOrEmpty(short_name) Then
            items.Add(name & String.Format(" ({0})", short_name))
        ElseIf Not String.IsNullOrEmpty(short_name) Then
            items.Add(short_name)
        ElseIf Not String.IsNullOrEmpty(name) Then
            items.Add(name)
        End If

        ' GetText runs before " руб." is added, so an empty sum leaves only "руб.", which
        ' currencyUnits removes.
        Dim fields As New Dictionary(Of String, String) From {
            {"ИНН:", propertyItem.INN},
            {"адрес:", propertyItem.Address?.FullAddress},
            {"уставный капитал:", GetText(propertyItem.CapitalSum) & " руб."},
            {"доля участия:", propertyItem.ProportionPortion},
            {"номинальная стоимость:", GetText(propertyItem.ProportionNominal) & " руб."},
            {"количество акций:", propertyItem.ProportionStock}
        }

        Return GetTextFromStructure(String.Join(", ", items), fields) & GetTextHelper(propertyItem)
    End Function

    Private Function GetPropertyText(propertyItem As OtherSecuritiesItem) As String
        Dim fields = New Dictionary(Of String, String) From {
                {"лицо, выпустившее ценную бумагу:", propertyItem.PersonReleasedSecurity},
                {"номинальная величина обязательства:", GetText(propertyItem.Nominal) & " руб."},
                {"общее количество:", propertyItem.Total}
            }

        Return GetTextFromStructure(propertyItem.Name, fields) & GetTextHelper(propertyItem)
    End Function

    Private Function GetPropertyText(propertyItem As ValueableItem) As String
        Dim items As New List(Of String)

        propertyItem.Name = GetText(propertyItem.Name)
        If Not String.IsNullOrEmpty(propertyItem.Name) Then
            items.Add(propertyItem.Name)
        End If

        Dim strIdentity As String = String.Empty
        ' With the address storage type, only the address is used. Otherwise the credit
        ' institution is used, and the contract requisites are added in parentheses only when the
        ' institution is also present.
        If propertyItem.StorageType = ValueableStorageType.Address Then
            strIdentity = GetText(propertyItem.StorageAddress?.FullAddress)
        Else
            strIdentity = GetText(propertyItem.StorageCreditInstitution)
            If Not String.IsNullOrEmpty(strIdentity) AndAlso Not String.IsNullOrEmpty(propertyItem.StorageRequisitet) Then
                strIdentity = String.Format("{0} (договор {1})", strIdentity, propertyItem.StorageRequisitet)
            End If
        End If

        If Not String.IsNullOrEmpty(strIdentity) Then
            items.Add(String.Format("место хранения: {0}", strIdentity))
        End If

        Return String.Join(", ", items) & GetTextHelper(propertyItem)
    End Function

    ''' <summary>
    ''' The trimmed price and name are written back onto the item. The suffixes come from
    ''' GetTextHelper4, not the shared overload.
    ''' </summary>
    Private Function GetPropertyText(propertyItem As DebtorsDebtItem) As String
        Dim items As New List(Of String)

        propertyItem.Price = GetText(propertyItem.Price)
        If Not String.IsNullOrEmpty(propertyItem.Price) Then
            items.Add($"Дебиторская задолженность в размере {propertyItem.Price} руб.")
        End If

        propertyItem.Name = GetText(propertyItem.Name)
        If Not String.IsNullOrEmpty(propertyItem.Name) Then
            items.Add($"дебитор: {propertyItem.Name}")
        End If

        ' The suffix is appended even when no price or name was found. The line can then hold only
        ' status notes.
        Return String.Join(", ", items) & GetTextHelper4(propertyItem)
    End Function

    Private Function GetPropertyText(propertyItem As MeansItem) As String
        Return GetText(propertyItem.Name) & GetTextHelper(propertyItem)
    End Function

    Private Function GetPropertyText(propertyItem As CustomItem) As String
        Dim items As New List(Of String)
        propertyItem.Name = GetText(propertyItem.Name)
        If Not String.IsNullOrEmpty(propertyItem.Name) Then
            items.Add(propertyItem.Name)
        End If
        ' Ownership type text is shown only when it is non-blank after trimming, but the untrimmed
        ' text is what gets inserted.
        If Not String.IsNullOrEmpty(GetText(propertyItem.GetOwnershipTypeText)) Then
            items.Add($"вид собственности: {propertyItem.GetOwnershipTypeText}")
        End If
        propertyItem.Quantity = GetText(propertyItem.Quantity)
        If Not String.IsNullOrEmpty(propertyItem.Quantity) Then
            items.Add($"количество: {propertyItem.Quantity} шт.")
        End If

        ' With no name, ownership type or quantity, the item returns an empty string and gets no
        ' suffix, so WriteSimpleGroup leaves it out.
        If items.Count = 0 Then
            Return String.Empty
        Else
            Return String.Join(", ", items) & GetTextHelper(propertyItem)
        End If

    End Function

#Region "Aдрес"
    ''' <summary>
    ''' Overload resolution happens at compile time. Callers whose argument type derives from
    ''' PersonalPropertySale bind here, and all others bind to the BasePropertyItem overload. The
    ''' DirectCast forces the base overload, so the call does not recurse into this one.
    ''' </summary>
    Private Function GetTextHelper(propertyItem As PersonalPropertySale) As String
        Return If(propertyItem.IsSold, " (объект продан)", String.Empty) & GetTextHelper(DirectCast(propertyItem, BasePropertyItem))
    End Function
    Private Function GetTextHelper4(propertyItem As DebtorsDebtItem) As String
        ' This overwrites IsSold from the receivable status, so a sold receivable is
        ' reported as "объект продан". The flag is changed on the item itself.
        propertyItem.IsSold = CBool(propertyItem.AccountsReceivableStatus = AccountsReceivableStatuses.Sold)
        ' The suffixes come in a fixed order: "not included" first, then "sold" from the flag just
        ' set, then "excluded" from the base overload.
        Return If(propertyItem.NotIncluded, " (объект не включен в конкурсную массу)", String.Empty) & GetTextHelper(DirectCast(propertyItem, PersonalPropertySale))
    End Function

    ''' <summary>
    ''' Adds only the "excluded from the estate" note. The sold and not-included notes are left to
    ''' the more specific overloads that call this one.
    ''' </summary>
    Private Function GetTextHelper(propertyItem As BasePropertyItem) As String
        Dim result As String
        If propertyItem.IsExcluded Then
            result = " (объект исключен из конкурсной массы)"
        Else
            result = String.Empty
        End If
        Return result
    End Function

#End Region


End Class
