' Builds the HTML table rows of a remains listing from the rows in ItemListCache.ItemList, walking
' them in cache order and emitting a bold header row whenever the group name changes. Each item
' row shows a sequence number, a descriptive name, the registration columns, the opening quantity,
' the closing value and a comment. Per-group subtotals and a grand total are accumulated while
' walking and written as summary rows. GetRemainsListForRI produces the same layout with one extra
' dash column, restricted to the items of one group tree found through ManProcID. Both return only
' row markup, so the caller supplies the surrounding table.
Imports System.Data.SqlClient
Imports System.Web
Imports log4net
Imports System.Text
Imports System.Windows.Forms.Application
Imports Microsoft.Office.Interop

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Domain.ShortReport
Imports OBVEVO.Domain.ObjectState
Imports OBVEVO.Domain.SimpleCalculation
Imports OBVEVO.Domain.CommercialCalculation
Imports OBVEVO.Domain.DepartmentInfo
Imports OBVEVO.Domain.ActStateNV
Imports OBVEVO.Domain.ConclusionStateNV
Imports OBVEVO.Domain.ItemInfo
Imports OBVEVO.Data.CurrencyDS

Partial Public MustInherit Class BaseGenerator

    ''' <summary>
    ''' Process identifier passed to ItemGroupBO.GetSubGroup by GetRemainsListForRI; it must be set
    ''' before that method is called.
    ''' </summary>
    Public ManProcID As Guid

    ''' <summary>
    ''' Returns nine-column rows: number, name, inventory number, year, registered quantity,
    ''' registered value, opening quantity, closing value, comment. With NotExistFilter False every
    ''' cached row is listed; with True only rows that are at_balance but not is_available pass, so
    ''' a row with at_balance True and is_available False is kept and one with both True is skipped.
    ''' </summary>
    Protected Function GetRemainsList(Optional ByVal NotExistFilter As Boolean = False) As String

        ' Объявляем необходимые параметры
        Dim result As New System.Text.StringBuilder
        ' Running row number; it advances only for rows that pass the filter, so numbering stays
        ' continuous across groups.
        Dim seqNumber As Integer = 1
        ' Slot 1 collects the registered value of available rows and slot 2 the closing value of
        ' rows at balance; slot 0 is not added to in this method.
        Dim totalSum(2) As Double
        Dim lastGroupItemName As String = String.Empty

        ' Хэш таблицы для сохранения порядка групп и соответствующих сумм
        Dim groupedItemSum As New Hashtable
        ' Keyed by group name and kept for the whole pass, so if a group name shows up again after
        ' another group, its subtotal keeps growing from the earlier rows.
        Dim groupedPermanentPrices As New Hashtable
        Dim groupedRemainsPrices As New Hashtable

        ' Объявляем десериализатор
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer

        ' Перебираем строки в DS
        For Each itemListRow As OBVEVO.Data.ItemListDS.ItemListRow In ItemListCache.ItemList

            ' Учитываем выборку
            If (NotExistFilter And itemListRow.at_balance And Not itemListRow.is_available) Or Not NotExistFilter Then

                ' Начинаем новую подгруппу
                If lastGroupItemName <> itemListRow.g_name Then
                    ' Пишем итоговую строку предыдущей группы
                    If lastGroupItemName <> "" Then
                        ' The subtotal row lines up with the nine data columns: blank, label,
                        ' three blanks, registered total in column six, blank, closing total in
                        ' column eight, blank.
                        result.Append("<tr align=""center""><td>&#xA0;</td>")
                        result.Append("<td align=""right""><b>Итого по группе:</b></td>")
                        result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
                        result.Append("<td><b>" + CType(groupedPermanentPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
                        result.Append("<td>&#xA0;</td>")
                        result.Append("<td><b>" + CType(groupedRemainsPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
                        result.Append("<td>&#xA0;</td></tr>")
                    End If

                    ' The name is remembered before the sums are seeded, so the next row of the
                    ' same group skips this whole branch.
                    lastGroupItemName = itemListRow.g_name
                    If Not groupedItemSum.Contains(itemListRow.g_name) Then
                        groupedItemSum.Add(itemListRow.g_name, 0.0)
                    End If
                    If Not groupedPermanentPrices.Contains(itemListRow.g_name) Then
                        groupedPermanentPrices.Add(itemListRow.g_name, 0.0)
                    End If
                    If Not groupedRemainsPrices.Contains(itemListRow.g_name) Then
                        groupedRemainsPrices.Add(itemListRow.g_name, 0.0)
                    End If
                    ' Group header spans all nine columns so it reads as a caption over the rows
                    ' that follow.
                    result.Append("<tr><td align=""center"" colspan=""9""><b>" + itemListRow.g_name + "</b></td></tr>")
                End If

                ' Every listed row opens here with its sequence number; the remaining eight cells
                ' are appended in fixed order below, and each branch emits exactly one cell so the
                ' columns stay aligned.
                result.Append("<tr align=""center""><td>" + CStr(seqNumber) + "</td>")

                ' Если группа Здания, Сооружения и т.д. то разбираем ОС
                Dim itemName As String = ""
                ' A row with a null name still gets a cell, filled with a non-breaking space.
                If Not itemListRow.IsnameNull Then

                    ' Only these four exact group names get the extended real-estate description;
                    ' any other group shows the plain name.
                    If itemListRow.g_name = "Здания" _
                    OrElse itemListRow.g_name = "Сооружения" _
                    OrElse itemListRow.g_name = "Изолированное помещение" _
                    OrElse itemListRow.g_name = "Земельный участок" Then

                        ' Парсим json
                        itemName = itemListRow.name
                        If Not itemListRow.IsjsonNull() Then
                            ' The row's json column is read as a RealEstateInfo, and a null json
                            ' leaves just the plain name.
                            Dim objInfo As OBVEVO.Domain.ItemInfo.RealEstateInfo = serializer.Deserialize(Of OBVEVO.Domain.ItemInfo.RealEstateInfo)(itemListRow.json)

                            ' Each attribute is appended only when present; VB treats Nothing as
                            ' equal to an empty string, so null text properties are skipped as
                            ' well. Example: name X, cadastral number K and area 50 give "X,
                            ' кадастровый номер: K; площадь: 50 кв. м.".
                            If objInfo.KadastrNumber <> "" Then itemName += ", кадастровый номер: " + objInfo.KadastrNumber
                            If objInfo.Appointment <> "" Then itemName += "; назначение объекта: " + objInfo.Appointment
                            If objInfo.SquareObject <> 0 Then itemName += "; площадь: " + objInfo.SquareObject.ToString + " кв. м."
                            If objInfo.Address <> "" Then itemName += "; адрес: " + objInfo.Address
                            If objInfo.VidRight <> "" Then itemName += "; вид права: " + objInfo.VidRight
                            If objInfo.DateGosReg <> "" Then itemName += "; дата государственной регистрации: " + objInfo.DateGosReg
                            If objInfo.NumberGosReg <> "" Then itemName += "; номер государственной регистрации: " + objInfo.NumberGosReg
                            If objInfo.FoundationGosReg <> "" Then itemName += "; основание государственной регистрации: " + objInfo.FoundationGosReg
                            If objInfo.RestrictionRight <> "" Then itemName += ";  ограничение права: " + objInfo.RestrictionRight
                        End If

                        result.Append("<td align=""left"">" + itemName + "</td>")
                    Else
                        result.Append("<td align=""left"">" + itemListRow.name + "</td>")
                    End If
                Else
                    result.Append("<td align=""left"">&#xA0;</td>")
                End If

                ' Missing inventory number or year still produce an empty cell so later cells keep
                ' their column.
                If Not itemListRow.Isinventory_numberNull Then
                    result.Append("<td>" + itemListRow.inventory_number + "</td>")
                Else
                    result.Append("<td>&#xA0;</td>")
                End If
                If Not itemListRow.Ismade_yearNull Then
                    ' The year is cast to Integer before printing, which drops any fractional part
                    ' held in the column.
                    result.Append("<td>" + CInt(itemListRow.made_year).ToString + "</td>")
                Else
                    result.Append("<td>&#xA0;</td>")
                End If

                ' Постановка на учет
                If itemListRow.is_available Then
                    result.Append("<td>")
                    If Not itemListRow.IsquantityNull Then
                        ' Quantity and currency unit are written back to back with no separator.
                        result.Append(itemListRow.quantity)
                        If Not itemListRow.IsvalutaNull Then
                            result.Append(itemListRow.valuta)
                        End If
                    Else
                        result.Append("&#xA0;")
                    End If
                    result.Append("</td>")

                    ' A price only counts towards the group subtotal and slot 1 when it is shown;
                    ' rows without a price add nothing.
                    If Not itemListRow.Isprice_permanentNull Then
                        result.Append("<td>" + CStr(itemListRow.price_permanent) + "</td>")
                        ' The hashtable stores boxed Doubles, so the value is read back as Double,
                        ' increased, and stored again under the same group key.
                        groupedPermanentPrices.Item(itemListRow.g_name) = CType(groupedPermanentPrices.Item(itemListRow.g_name), Double) + CDbl(itemListRow.price_permanent)
                        totalSum(1) += (itemListRow.price_permanent)
                    Else
                        result.Append("<td>&#xA0;</td>")
                    End If
                Else
                    ' Items that are not available get two dash cells in place of quantity and
                    ' registered value, and their price is left out of the registered totals.
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                End If

                ' Остаток на начало периода
                result.Append("<td>")
                If Not itemListRow.IsquantityNull Then
                    ' The opening-quantity cell repeats the same quantity and unit as the
                    ' registration column, but it is written for every row, available or not.
                    result.Append(itemListRow.quantity)
                    If Not itemListRow.IsvalutaNull Then
                        result.Append(itemListRow.valuta)
                    End If
                Else
                    result.Append("&#xA0;")
                End If
                result.Append("</td>")

                ' Остаток на конец периода
                If itemListRow.at_balance Then
                    ' The closing value uses the same price_permanent as the registered value, so
                    ' an available row at balance adds its price to both slot 1 and slot 2.
                    If Not itemListRow.Isprice_permanentNull Then
                        result.Append("<td>" + CStr(itemListRow.price_permanent) + "</td>")
                        groupedRemainsPrices.Item(itemListRow.g_name) = CType(groupedRemainsPrices.Item(itemListRow.g_name), Double) + CDbl(itemListRow.price_permanent)
                        totalSum(2) += (itemListRow.price_permanent)
                    Else
                        result.Append("<td>&#xA0;</td>")
                    End If
                Else
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                End If

                ' The comment is shown only when it has non-whitespace text, and it is
                ' HTML-encoded; an empty or whitespace-only comment becomes a dash entity.
                If Not itemListRow.IscommentNull AndAlso itemListRow.comment.Trim.Length > 0 Then
                    result.Append("<td>" + HttpUtility.HtmlEncode(itemListRow.comment) + "</td></tr>")
                Else
                    result.Append("<td>&#0151;</td></tr>")
                End If

                ' Skipped rows leave the counter untouched, which keeps the numbers gap-free.
                seqNumber += 1
            End If
        Next

        ' Пишем последнюю итоговую строку
        If lastGroupItemName <> "" Then
            ' After the loop the last group still needs its subtotal, because subtotals are
            ' otherwise written only when the next group begins; no rows passing the filter means
            ' no subtotal at all.
            result.Append("<tr align=""center""><td>&#xA0;</td>")
            result.Append("<td align=""right""><b>Итого по группе:</b></td>")
            result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            result.Append("<td><b>" + CType(groupedPermanentPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td><b>" + CType(groupedRemainsPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
            result.Append("<td>&#xA0;</td></tr>")
        End If

        ' Пишем итоговую строку
        If totalSum(0) + totalSum(1) + totalSum(2) > 0 Then
            ' The grand total appears only when the summed slots are positive, so a listing whose
            ' prices are all null or zero ends without an "Итого" row.
            result.Append("<tr align=""center""><td>&#xA0;</td>")
            result.Append("<td align=""right""><b>Итого:</b></td>")
            result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            result.Append("<td><b>" + CStr(totalSum(1)) + "</b></td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td><b>" + CStr(totalSum(2)) + "</b></td>")
            result.Append("<td>&#xA0;</td></tr>")
        End If

        ' Only row markup is returned, and an empty string if nothing passed the filter.
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Same output as GetRemainsList, but limited to the items of one group and its subgroups, and
    ''' with ten columns: an extra dash cell sits between the registered value and the opening
    ''' quantity.
    ''' </summary>
    Protected Function GetRemainsListForRI(Optional ByVal NotExistFilter As Boolean = False) As String

        ' Объявляем необходимые параметры
        Dim result As New System.Text.StringBuilder
        Dim seqNumber As Integer = 1
        Dim totalSum(2) As Double
        Dim lastGroupItemName As String = String.Empty

        ' Хэш таблицы для сохранения порядка групп и соответствующих сумм
        Dim groupedItemSum As New Hashtable
        Dim groupedPermanentPrices As New Hashtable
        Dim groupedRemainsPrices As New Hashtable

        ' The root group id is derived from the constant 16 through Util.ConvertLongToGuid.
        Dim movingID = Util.ConvertLongToGuid(16)
        ' Subgroup ids are looked up for the current ManProcID, and the root id is then added so
        ' items filed directly under the root are included too.
        Dim groupIds As List(Of Guid) = ItemGroupBO.GetSubGroup(ManProcID, movingID).ItemGroup.Select(Function(g) g.id).ToList()
        groupIds.Add(movingID)
        ' The filter keeps the cache order, so group headers and subtotals come out exactly as
        ' they would in GetRemainsList for the same rows.
        Dim itemListSort As List(Of ItemListDS.ItemListRow) = ItemListCache.ItemList.Where(Function(x) groupIds.Contains(x.group_id)).ToList()

        ' Объявляем десериализатор
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer

        ' Перебираем строки в DS
        For Each itemListRow As OBVEVO.Data.ItemListDS.ItemListRow In itemListSort

            ' Учитываем выборку
            If (NotExistFilter And itemListRow.at_balance And Not itemListRow.is_available) Or Not NotExistFilter Then

                ' Начинаем новую подгруппу
                If lastGroupItemName <> itemListRow.g_name Then
                    ' Пишем итоговую строку предыдущей группы
                    If lastGroupItemName <> "" Then
                        ' This subtotal row has an extra blank before the closing total to match
                        ' the ten-column layout; the totals land in columns six and nine.
                        result.Append("<tr align=""center""><td>&#xA0;</td>")
                        result.Append("<td align=""right""><b>Итого по группе:</b></td>")
                        result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
                        result.Append("<td><b>" + CType(groupedPermanentPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
                        result.Append("<td>&#xA0;</td>")
                        result.Append("<td>&#xA0;</td>")
                        result.Append("<td><b>" + CType(groupedRemainsPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
                        result.Append("<td>&#xA0;</td></tr>")
                    End If

                    lastGroupItemName = itemListRow.g_name
                    If Not groupedItemSum.Contains(itemListRow.g_name) Then
                        groupedItemSum.Add(itemListRow.g_name, 0.0)
                    End If
                    If Not groupedPermanentPrices.Contains(itemListRow.g_name) Then
                        groupedPermanentPrices.Add(itemListRow.g_name, 0.0)
                    End If
                    If Not groupedRemainsPrices.Contains(itemListRow.g_name) Then
                        groupedRemainsPrices.Add(itemListRow.g_name, 0.0)
                    End If

                    ' Header span is ten columns here, matching the extra dash cell in each item
                    ' row.
                    result.Append("<tr><td align=""center"" colspan=""10""><b>" + itemListRow.g_name + "</b></td></tr>")
                End If

                result.Append("<tr align=""center""><td>" + CStr(seqNumber) + "</td>")

                ' Если группа Здания, Сооружения и т.д. то разбираем ОС
                Dim itemName As String = ""
                If Not itemListRow.IsnameNull Then

                    If itemListRow.g_name = "Здания" _
                    OrElse itemListRow.g_name = "Сооружения" _
                    OrElse itemListRow.g_name = "Изолированное помещение" _
                    OrElse itemListRow.g_name = "Земельный участок" Then

                        ' Парсим json
                        itemName = itemListRow.name
                        If Not itemListRow.IsjsonNull() Then
                            Dim objInfo As RealEstateInfo = serializer.Deserialize(Of RealEstateInfo)(itemListRow.json)

                            If objInfo.KadastrNumber <> "" Then itemName += ", кадастровый номер: " + objInfo.KadastrNumber
                            If objInfo.Appointment <> "" Then itemName += "; назначение объекта: " + objInfo.Appointment
                            If objInfo.SquareObject <> 0 Then itemName += "; площадь: " + objInfo.SquareObject.ToString + " кв. м."
                            If objInfo.Address <> "" Then itemName += "; адрес: " + objInfo.Address
                            If objInfo.VidRight <> "" Then itemName += "; вид права: " + objInfo.VidRight
                            If objInfo.DateGosReg <> "" Then itemName += "; дата государственной регистрации: " + objInfo.DateGosReg
                            If objInfo.NumberGosReg <> "" Then itemName += "; номер государственной регистрации: " + objInfo.NumberGosReg
                            If objInfo.FoundationGosReg <> "" Then itemName += "; основание государственной регистрации: " + objInfo.FoundationGosReg
                            If objInfo.RestrictionRight <> "" Then itemName += ";  ограничение права: " + objInfo.RestrictionRight
                        End If

                        result.Append("<td align=""left"">" + itemName + "</td>")
                    Else
                        result.Append("<td align=""left"">" + itemListRow.name + "</td>")
                    End If
                Else
                    result.Append("<td align=""left"">&#xA0;</td>")
                End If

                If Not itemListRow.Isinventory_numberNull Then
                    result.Append("<td>" + itemListRow.inventory_number + "</td>")
                Else
                    result.Append("<td>&#xA0;</td>")
                End If
                If Not itemListRow.Ismade_yearNull Then
                    result.Append("<td>" + CInt(itemListRow.made_year).ToString + "</td>")
                Else
                    result.Append("<td>&#xA0;</td>")
                End If

                ' Постановка на учет
                If itemListRow.is_available Then
                    result.Append("<td>")
                    If Not itemListRow.IsquantityNull Then
                        result.Append(itemListRow.quantity)
                        If Not itemListRow.IsvalutaNull Then
                            result.Append(itemListRow.valuta)
                        End If
                    Else
                        result.Append("&#xA0;")
                    End If
                    result.Append("</td>")

                    If Not itemListRow.Isprice_permanentNull Then
                        result.Append("<td>" + CStr(itemListRow.price_permanent) + "</td>")
                        groupedPermanentPrices.Item(itemListRow.g_name) = CType(groupedPermanentPrices.Item(itemListRow.g_name), Double) + CDbl(itemListRow.price_permanent)
                        totalSum(1) += (itemListRow.price_permanent)
                    Else
                        result.Append("<td>&#xA0;</td>")
                    End If
                Else
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                End If

                ' The added dash column is written for every row, so every item row has exactly
                ' ten cells.
                result.Append("<td align=""center"" valign=""center"">—</td>")

                ' Остаток на начало периода
                result.Append("<td>")
                ' From here on the cells match GetRemainsList: opening quantity, closing value,
                ' comment.
                If Not itemListRow.IsquantityNull Then
                    result.Append(itemListRow.quantity)
                    If Not itemListRow.IsvalutaNull Then
                        result.Append(itemListRow.valuta)
                    End If

                Else
                    result.Append("&#xA0;")
                End If
                result.Append("</td>")

                ' Остаток на конец периода
                If itemListRow.at_balance Then
                    ' Closing values add to the group's remains subtotal and to slot 2, exactly as
                    ' in GetRemainsList.
                    If Not itemListRow.Isprice_permanentNull Then
                        result.Append("<td>" + CStr(itemListRow.price_permanent) + "</td>")
                        groupedRemainsPrices.Item(itemListRow.g_name) = CType(groupedRemainsPrices.Item(itemListRow.g_name), Double) + CDbl(itemListRow.price_permanent)
                        totalSum(2) += (itemListRow.price_permanent)
                    Else
                        result.Append("<td>&#xA0;</td>")
                    End If
                Else
                    result.Append("<td align=""center"" valign=""center"">—</td>")
                End If

                If Not itemListRow.IscommentNull AndAlso itemListRow.comment.Trim.Length > 0 Then
                    result.Append("<td>" + HttpUtility.HtmlEncode(itemListRow.comment) + "</td></tr>")
                Else
                    result.Append("<td>&#0151;</td></tr>")
                End If

                seqNumber += 1
            End If
        Next

        ' Пишем последнюю итоговую строку
        If lastGroupItemName <> "" Then
            ' The final subtotal is written for the last group seen, with the same ten-cell layout
            ' as the one written at each group change.
            result.Append("<tr align=""center""><td>&#xA0;</td>")
            result.Append("<td align=""right""><b>Итого по группе:</b></td>")
            result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            result.Append("<td><b>" + CType(groupedPermanentPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td><b>" + CType(groupedRemainsPrices.Item(lastGroupItemName), Double).ToString() + "</b></td>")
            result.Append("<td>&#xA0;</td></tr>")
        End If

        ' Пишем итоговую строку
        If totalSum(0) + totalSum(1) + totalSum(2) > 0 Then
            ' The grand total follows the same positive-sum rule as GetRemainsList, with the extra
            ' blank keeping the closing total in column nine.
            result.Append("<tr align=""center""><td>&#xA0;</td>")
            result.Append("<td align=""right""><b>Итого:</b></td>")
            result.Append("<td>&#xA0;</td><td>&#xA0;</td><td>&#xA0;</td>")
            result.Append("<td><b>" + CStr(totalSum(1)) + "</b></td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td>&#xA0;</td>")
            result.Append("<td><b>" + CStr(totalSum(2)) + "</b></td>")
            result.Append("<td>&#xA0;</td></tr>")
        End If

        Return result.ToString()
    End Function

End Class
