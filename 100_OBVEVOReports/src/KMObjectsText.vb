' Renders the items of a bankruptcy estate as HTML fragments written to a TextWriter: each group
' becomes a div caption followed by a ul with one li per object, with notes for excluded or sold
' objects. Item rows are loaded per management procedure and group. A group is written only when
' it has rows and a caption in the caller's groupsNames dictionary, which AddGroupsNames and
' AddPersonalGroupsNames fill. GetObjectTextMethod picks the per-row text formatter from a group
' id. Load failures are logged and treated as an empty group. Debtor debts and bank accounts have
' their own writers, and the bank writer shares a caller-owned bankInfoDict cache between calls.
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports Newtonsoft.Json
Imports System.Text

Partial Public Class KMObjectsText

    ''' <summary>
    ''' Shared by all instances; used only to record load and deserialization failures, which are
    ''' otherwise swallowed.
    ''' </summary>
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(KMObjectsText))

    ''' <summary>
    ''' Bank name and account number resolved for one account id, cached in bankInfoDict so repeated
    ''' rows skip the account and contact lookups.
    ''' </summary>
    Private Class BankInfo
        Property BankName As String
        Property BankAccount As String
    End Class

    ''' <summary>
    ''' Writes the debtor-debt block only when the procedure has at least one debt row; otherwise
    ''' nothing, not even the caption, is emitted.
    ''' </summary>
    Private Sub WriteDebitorDebt(ByVal writer As TextWriter, manProcId As Guid)
        Dim ds As DeptorsDebtDS = Data.BO.DeptorDebtsBO.GetByManProcId(manProcId, Nothing, Nothing)

        If ds.DeptorsDebt.Any() Then
            writer.WriteLine("    <div>Дебиторская задолженность:</div>")
            writer.WriteLine("    <ul>")

            For Each row As DeptorsDebtDS.DeptorsDebtRow In ds.DeptorsDebt
                writer.Write("      <li>")

                ' GetText returns an empty string for a row without a debtor name, but the li and
                ' its status notes are still written, so such a row shows as a bare item.
                Dim crowText As String = GetText(row)

                writer.Write(crowText)

                If row.item_exclude Then writer.Write(" (исключен из конкурсной массы)")
                If row.item_sold Then writer.Write(" (объект продан)")
                ' Unlike the item-list writers, debts also get a note when the object is not
                ' included in the estate.
                If row.not_included Then writer.Write(" (объект не включен в конкурсную массу)")

                writer.WriteLine("</li>")
            Next

            writer.WriteLine("    </ul>")
        End If
    End Sub

    ''' <summary>
    ''' Rows with a bank reference are described through the resolved bank and account, and rows
    ''' without one are described as cash with currency. Rows whose text comes out empty are skipped
    ''' entirely, so the list may be empty even when the caption was written.
    ''' </summary>
    Private Sub WriteBankDepositeAccountsKMText(ByVal writer As TextWriter, manProcId As Guid, groupId As Guid,
                                                bankInfoDict As Dictionary(Of Guid, BankInfo), groupsNames As Dictionary(Of Guid, String))

        Dim DS As ItemListDS = Nothing
        Try
            DS = Data.BO.ItemListBO.GetByGroup(manProcId, groupId)
        Catch ex As Exception
            log.Error($"Произошла ошибка при загрузке объектов КМ для параметра надстройки Word по идентификатору группы: {groupId}.")

            ' An empty dataset makes the group silently disappear instead of aborting the whole
            ' document.
            DS = New ItemListDS
        End Try

        ' Both a non-empty group and a known caption are required; a group missing from
        ' groupsNames is never written.
        If DS.ItemList.Any() AndAlso groupsNames.ContainsKey(groupId) Then

            writer.WriteLine($"    <div>{groupsNames(groupId)}:</div>")
            writer.WriteLine("    <ul>")

            For Each row As ItemListDS.ItemListRow In DS.ItemList
                Dim crowText As String = String.Empty

                If Not row.IsbankNull() Then
                    Dim bankInfo As BankInfo = Nothing

                    ' Cache hit avoids two database lookups for rows sharing the same bank
                    ' reference.
                    If bankInfoDict.ContainsKey(row.bank) Then
                        bankInfo = bankInfoDict(row.bank)
                    Else
                        Dim bankAccDS As DeptorAccountDS = Data.BO.DeptorAccountBO.GetById(row.bank, Nothing)
                        ' If the account is not found, nothing is cached, so bankInfo stays
                        ' Nothing, the row text stays empty and the row is dropped; later rows
                        ' with that reference repeat the lookup.
                        If bankAccDS.DeptorAccount.Count > 0 Then
                            bankInfo = New BankInfo()
                            Dim deptorAccountRow As DeptorAccountDS.DeptorAccountRow = bankAccDS.DeptorAccount(0)

                            bankInfo.BankAccount = deptorAccountRow.account

                            Dim contactDS As ContactDS = Data.BO.ContactBO.GetById(deptorAccountRow.account_contact_id, Nothing, Nothing)
                            If contactDS.Contact.Count > 0 Then
                                ' The bank's name is taken from the contact's lastname field; if
                                ' no contact is found BankName stays Nothing and
                                ' GetText_BankDepositeAccounts returns empty text for the row.
                                bankInfo.BankName = contactDS.Contact(0).lastname
                            End If

                            ' Stored under the loaded account's deptor_account_id; Dictionary.Add
                            ' throws if that key is already present.
                            bankInfoDict.Add(deptorAccountRow.deptor_account_id, bankInfo)
                        End If
                    End If

                    If bankInfo IsNot Nothing Then
                        crowText = GetText_BankDepositeAccounts(row, bankInfo)
                    End If
                Else
                    crowText = GetText_CashAssetsCurrency(row)
                End If

                If Not String.IsNullOrEmpty(crowText) Then
                    writer.Write("      <li>")

                    writer.Write(crowText)

                    If row.item_exclude Then writer.Write(" (исключен из конкурсной массы)")
                    If row.item_sold Then writer.Write(" (объект продан)")

                    writer.WriteLine("</li>")
                End If
            Next

            writer.WriteLine("    </ul>")
        End If

    End Sub

    ''' <summary>
    ''' With a non-empty tag list, rows are written grouped in the order of the tags given, and rows
    ''' whose tag is not listed are left out. With no tags, it falls back to writing every row of
    ''' the group.
    ''' </summary>
    Private Sub WriteRealEstateKMTextWithTag(ByVal writer As TextWriter, manProcId As Guid, groupId As Guid,
                                             tags As IEnumerable(Of DBCommon.AssetsTag), groupsNames As Dictionary(Of Guid, String))

        If tags IsNot Nothing AndAlso tags.Any() Then

            Dim DS As ItemListDS = Nothing

            Try
                DS = Data.BO.ItemListBO.GetByGroup(manProcId, groupId)
            Catch ex As Exception
                log.Error($"Произошла ошибка при загрузке объектов КМ для параметра надстройки Word по идентификатору группы: {groupId}.")

                DS = New ItemListDS
            End Try

            If DS.ItemList.Any() AndAlso groupsNames.ContainsKey(groupId) Then

                writer.WriteLine($"    <div>{groupsNames(groupId)}:</div>")
                writer.WriteLine("    <ul>")

                ' The formatter is chosen once per group from groupId itself, so the text shape
                ' follows the group, not the tag.
                Dim getTextMethod As Func(Of ItemListDS.ItemListRow, String) = GetObjectTextMethod(groupId)

                For Each tg As DBCommon.AssetsTag In tags

                    ' Converts the enum to Integer for comparison with the row's tag column; the
                    ' lazy Where below is fully enumerated by WriteObjects within this iteration.
                    Dim tag As Integer = tg

                    Dim rows As IEnumerable(Of ItemListDS.ItemListRow) = DS.ItemList.Where(Function(row) row.tag = tag)

                    ' A tag listed twice makes its rows appear twice in the list.
                    WriteObjects(rows, writer, getTextMethod)

                Next

                writer.WriteLine("    </ul>")

            End If

        Else
            WriteObjects(writer, manProcId, groupId, groupsNames)
        End If
    End Sub

    Private Sub WriteObjects(ByVal writer As System.IO.TextWriter, ByVal manProcId As Guid, ByVal groupId As Guid, ByVal groupsNames As Dictionary(Of Guid, String))
        WriteObjects(writer, manProcId, groupId, groupId, groupsNames)
    End Sub

    ''' <summary>
    ''' groupId selects which rows are loaded and which caption is shown, while textGroupId selects
    ''' the formatter, so one group's rows can be described in another group's style; the
    ''' four-argument overload passes the same id for both.
    ''' </summary>
    Private Sub WriteObjects(ByVal writer As System.IO.TextWriter, ByVal manProcId As Guid, ByVal groupId As Guid, ByVal textGroupId As Guid, ByVal groupsNames As Dictionary(Of Guid, String))

        Dim DS As ItemListDS = Nothing

        Try
            DS = Data.BO.ItemListBO.GetByGroup(manProcId, groupId)
        Catch ex As Exception
            log.Error($"Произошла ошибка при загрузке объектов КМ для параметра надстройки Word по идентификатору группы: {groupId}.")

            DS = New ItemListDS
        End Try

        If DS.ItemList.Any() AndAlso groupsNames.ContainsKey(groupId) Then

            writer.WriteLine($"    <div>{groupsNames(groupId)}:</div>")
            writer.WriteLine("    <ul>")

            Dim getTextMethod As Func(Of ItemListDS.ItemListRow, String) = GetObjectTextMethod(textGroupId)
            WriteObjects(DS, writer, getTextMethod)

            writer.WriteLine("    </ul>")

        End If

    End Sub

    ''' <summary>
    ''' Convenience overload that writes every row of the dataset.
    ''' </summary>
    Private Sub WriteObjects(ByVal DS As ItemListDS, ByVal writer As System.IO.TextWriter, ByVal getTextMethod As Func(Of ItemListDS.ItemListRow, String))
        WriteObjects(DS.ItemList, writer, getTextMethod)
    End Sub

    ''' <summary>
    ''' Writes no ul wrapper; callers open and close the list around it. An empty text still
    ''' produces an li.
    ''' </summary>
    Private Sub WriteObjects(ByVal rows As IEnumerable(Of ItemListDS.ItemListRow), ByVal writer As System.IO.TextWriter, ByVal getTextMethod As Func(Of ItemListDS.ItemListRow, String))
        For Each row As ItemListDS.ItemListRow In rows
            writer.Write("      <li>")

            Dim crowText As String = getTextMethod(row)

            writer.Write(crowText)

            If row.item_exclude Then writer.Write(" (исключен из конкурсной массы)")
            If row.item_sold Then writer.Write(" (объект продан)")

            writer.WriteLine("</li>")
        Next
    End Sub

    ''' <summary>
    ''' Adds captions for custom groups that are not personal-property groups. Dictionary.Add throws
    ''' on an id that is already present, so each group id may be added only once per dictionary.
    ''' </summary>
    Private Sub AddGroupsNames(ByVal groupDS As ItemGroupDS, ByVal groupsNames As Dictionary(Of Guid, String))

        For Each group In groupDS.ItemGroup.Where(Function(gp) Not gp.is_personal_property_group AndAlso gp.iscustom)

            groupsNames.Add(group.group_id, group.name)

        Next

    End Sub

    ''' <summary>
    ''' Counterpart of AddGroupsNames for non-custom, non-personal-property groups; calling both on
    ''' one dictionary covers every non-personal group without overlap.
    ''' </summary>
    Private Sub AddPersonalGroupsNames(ByVal groupDS As ItemGroupDS, ByVal groupsNames As Dictionary(Of Guid, String))

        For Each group In groupDS.ItemGroup.Where(Function(gp) Not gp.is_personal_property_group AndAlso Not gp.iscustom)

            groupsNames.Add(group.group_id, group.name)

        Next

    End Sub

    ''' <summary>
    ''' Maps a group id to its text formatter. Groups in the first list get name, year and quantity.
    ''' Real-estate groups get name with cadastral details, and the fifth list and any unrecognised
    ''' id get the name only. Cash assets get name and ruble sum. Bank-deposit accounts are rejected
    ''' because they need bank info that only WriteBankDepositeAccountsKMText supplies.
    ''' </summary>
    Private Function GetObjectTextMethod(ByVal textGroupId As Guid) As Func(Of ItemListDS.ItemListRow, String)

        Dim getTextMethod As Func(Of ItemListDS.ItemListRow, String)

        If textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Pledge) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.TransportRetraining) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.OfficeEquipmentRetraining) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.TechEquipmentRetraining) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Livestock) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Vehicles) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Stocks) OrElse
           textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.StocksOther) Then

            getTextMethod = AddressOf GetText_TechEquipment

        ElseIf textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstate) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstateIncome) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstateWealth) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstatePledge) Then

            getTextMethod = AddressOf GetText_RealEstate

        ElseIf textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.TechEquipment) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Standing) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.OfficeEquipment) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Others) OrElse
                textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Transport_retraining) Then

            getTextMethod = AddressOf GetText_TransportRetraining

        ElseIf textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets) Then
            getTextMethod = AddressOf GetText_CashAssets

        ElseIf textGroupId = DBCommon.GetGuid(DBCommon.SystemItemGroups.BankDepositeAccounts) Then

            ' Throws rather than picking a formatter, so passing this group to WriteObjects or
            ' WriteRealEstateKMTextWithTag fails instead of producing wrong text.
            Throw New NotSupportedException($"Текст для группы Денежные средства можно получить в методе {NameOf(GetText_CashAssets)}.")

        Else
            getTextMethod = AddressOf GetText_TransportRetraining
        End If

        Return getTextMethod

    End Function

    ''' <summary>
    ''' An object without a name yields empty text regardless of its JSON details.
    ''' </summary>
    Private Function GetText_RealEstate(ByVal row As ItemListDS.ItemListRow) As String

        Dim resText As String
        Dim sb As New StringBuilder()

        ' Наименование объекта КМ
        If Not String.IsNullOrEmpty(row.name) Then
            sb.Append(row.name)
        Else
            resText = String.Empty
            Return resText
        End If

        If Not row.IsjsonNull() AndAlso Not String.IsNullOrEmpty(row.json) Then

            ' Информация о здании
            Dim objInfo As ItemInfo.RealEstateInfo = Nothing
            Try
                ' A malformed JSON payload is logged and the text falls back to the name alone.
                objInfo = JsonConvert.DeserializeObject(Of ItemInfo.RealEstateInfo)(row.json)
            Catch ex As Exception
                log.Error($"Загрузка текста в параметр надстройки WORD ""Список КМ"" - Ошибка при десериализации данных здания. ИД объекта: {row.item_id}.")
            End Try

            If objInfo IsNot Nothing Then
                ' Кадастровый номер из раздела "Основные объекты".Параметры объекта
                If Not String.IsNullOrEmpty(objInfo.KadastrNumber) Then
                    sb.AppendFormat(", кадастровый номер: {0}", objInfo.KadastrNumber)
                End If

                ' Назначение из раздела "Основные объекты".Параметры объекта
                If Not String.IsNullOrEmpty(objInfo.Appointment) Then
                    sb.AppendFormat(", назначение: {0}", objInfo.Appointment)
                End If

                ' Площадь из раздела "Основные объекты".Параметры объекта
                If objInfo.SquareObject > 0 Then
                    sb.AppendFormat(", площадь: {0} кв. м.", objInfo.SquareObject)
                End If

                ' Адрес из раздела "Основные объекты".Параметры объекта
                If Not String.IsNullOrEmpty(objInfo.Address) Then
                    sb.AppendFormat(", адрес: {0}", objInfo.Address)
                End If

            End If

        End If

        resText = sb.ToString()

        Return resText
    End Function

    Private Function GetText_TransportRetraining(ByVal row As ItemListDS.ItemListRow) As String

        Dim resText As String = String.Empty

        If Not String.IsNullOrEmpty(row.name) Then
            resText = row.name
        End If

        Return resText

    End Function

    ''' <summary>
    ''' The amount is what remains outstanding: Summ minus the exacted, debited, otherwise exacted
    ''' and repaid amounts, with each null column treated as zero. Example: Summ 1000, ExactSumm 200
    ''' and sum_debited 100 give 700, printed with two decimals in the current culture. A sold debt
    ''' is always shown as 0.
    ''' </summary>
    Private Function GetText(ByVal row As DeptorsDebtDS.DeptorsDebtRow) As String
        Dim resText As String

        If Not String.IsNullOrEmpty(row.DebitorName) Then

            Dim summ As Decimal = 0

            ' For sold debts every subtraction is skipped, leaving summ at 0.
            If Not row.item_sold Then

                If Not row.IsSummNull Then summ += row.Summ
                If Not row.IsExactSummNull Then summ -= row.ExactSumm
                If Not row.Issum_debitedNull Then summ -= row.sum_debited
                If Not row.Issum_exactedNull Then summ -= row.sum_exacted
                If Not row.Issum_repaid_debtorNull Then summ -= row.sum_repaid_debtor
            End If

            resText = $"Дебиторская задолженность в размере {summ:N2} руб., дебитор: {row.DebitorName}"
        Else
            resText = String.Empty
        End If

        Return resText

    End Function

    ''' <summary>
    ''' Builds "name, year, quantity unit". Each part is appended only when its column is not null,
    ''' and the unit is appended only together with a quantity.
    ''' </summary>
    Private Function GetText_TechEquipment(ByVal row As ItemListDS.ItemListRow) As String

        Dim resText As String
        Dim sb As New StringBuilder()

        If Not String.IsNullOrEmpty(row.name) Then
            sb.Append(row.name)
        Else
            resText = String.Empty
            Return resText
        End If

        If Not row.Ismade_yearNull Then
            sb.AppendFormat(", год выпуска: {0}", row.made_year)
        End If

        If Not row.IsquantityNull Then
            sb.AppendFormat(", количество: {0}", row.quantity)

            If Not row.IsvalutaNull AndAlso Not String.IsNullOrEmpty(row.valuta) Then

                ' The builder already holds the name at this point, so a space always separates
                ' the quantity from its unit.
                If sb.Length > 0 Then
                    sb.Append(" ")
                End If

                sb.Append(row.valuta)

            End If

        End If

        resText = sb.ToString()

        Return resText

    End Function

    ''' <summary>
    ''' The sum is always labelled in rubles; currency columns are not consulted here, unlike
    ''' GetText_CashAssetsCurrency.
    ''' </summary>
    Private Function GetText_CashAssets(ByVal row As ItemListDS.ItemListRow) As String

        Dim resText As String
        Dim sb As New StringBuilder()

        ' Наименование объекта КМ

        If Not String.IsNullOrEmpty(row.name) Then
            sb.Append(row.name)
        Else
            resText = String.Empty
            Return resText
        End If

        If Not row.Isitem_sumNull Then
            sb.AppendFormat(", сумма: {0} руб.", Util.FormatCurrency(row.item_sum))
        End If

        resText = sb.ToString

        Return resText
    End Function

    ''' <summary>
    ''' Returns empty text when the bank name is missing, which makes the caller drop the row.
    ''' Currency is shown only together with a sum.
    ''' </summary>
    Private Function GetText_BankDepositeAccounts(ByVal row As ItemListDS.ItemListRow, bankInfo As BankInfo) As String

        Dim resText As String
        Dim sb As New StringBuilder()

        If Not String.IsNullOrEmpty(bankInfo.BankName) Then
            sb.AppendFormat("{0}, р/с {1}", bankInfo.BankName, bankInfo.BankAccount)
        Else
            resText = String.Empty
            Return resText
        End If

        If Not row.Isitem_sumNull Then
            sb.AppendFormat(", сумма: {0}", Util.FormatCurrency(row.item_sum))

            ' Any non-empty currency other than "рубль", compared case-insensitively, is printed
            ' as is. Example: "USD" gives ", валюта: USD", while "Рубль", an empty value or null
            ' all print ", валюта: рубль".
            If (Not row.IsvalutaNull AndAlso Not String.IsNullOrEmpty(row.valuta)) AndAlso row.valuta.ToLower() <> "рубль" Then
                sb.AppendFormat(", валюта: {0}", row.valuta)
            Else
                sb.Append(", валюта: рубль")
            End If

        End If

        resText = sb.ToString

        Return resText

    End Function

    ''' <summary>
    ''' Same sum and currency rules as GetText_BankDepositeAccounts, but headed by the item name
    ''' instead of bank and account; used for rows that have no bank reference.
    ''' </summary>
    Private Function GetText_CashAssetsCurrency(ByVal row As ItemListDS.ItemListRow) As String

        Dim resText As String
        Dim sb As New StringBuilder()

        If Not String.IsNullOrEmpty(row.name) Then
            sb.Append(row.name)
        Else
            resText = String.Empty
            Return resText
        End If

        If Not row.Isitem_sumNull Then
            sb.AppendFormat(", сумма: {0}", Util.FormatCurrency(row.item_sum))

            If (Not row.IsvalutaNull AndAlso Not String.IsNullOrEmpty(row.valuta)) AndAlso row.valuta.ToLower() <> "рубль" Then
                sb.AppendFormat(", валюта: {0}", row.valuta)
            Else
                sb.Append(", валюта: рубль")
            End If

        End If

        resText = sb.ToString

        Return resText

    End Function

End Class
