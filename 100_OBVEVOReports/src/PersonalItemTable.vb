' Builds HTML table rows that describe an individual's property for the procedure identified by a
' Guid. Both public functions load the item list for that Guid and deserialize each row's JSON
' into per-category lists through CreateDsForPersonTable. They then render those lists as table
' rows appended to a StringBuilder. GetPersonalItemTable writes five-column rows, split by whether
' an item has a named mortgagee and by its object_not_in_KM flag. GetPersonalItemWithSummFUTable
' writes numbered three-column rows. Running totals live in the four sum fields, which AddSummary
' and the money sections update and the closing row reads, and the unit divisor and format string
' must be set before any row is formatted.
Imports OBVEVO.Data
Imports System.Net
Imports System.Text

Public Class PersonalItemTable

    ''' <summary>
    ''' Running total of the first value column for rows whose object_not_in_KM flag is false. It is
    ''' kept in raw units and divided by _defaultUnitThousand only when printed.
    ''' GetPersonalItemWithSummFUTable also uses it as its only printed total.
    ''' </summary>
    Private _allBalanceSum As Double
    ''' <summary>
    ''' Running total of the second value column for unflagged rows; AddSummary fills it from
    ''' cost_appraiser, or from total_cost_appraiser for lists rendered in total mode.
    ''' </summary>
    Private _allBaseSum As Double
    ''' <summary>
    ''' Running total of the third value column, the first of the two columns used by rows flagged
    ''' object_not_in_KM; it is filled from cost_FU, total_cost or a rouble balance.
    ''' </summary>
    Private _allHasMortgageBalanceSum As Double
    ''' <summary>
    ''' Running total of the fourth value column for flagged rows, filled from cost_appraiser or
    ''' total_cost_appraiser.
    ''' </summary>
    Private _allHasMortgageBaseSum As Double
    ''' <summary>
    ''' Divisor applied to every value before printing: 1000 in thousands mode, otherwise 1, so a
    ''' stored 2500 prints as 2.5 with three decimals in thousands mode.
    ''' </summary>
    Private _defaultUnitThousand As Integer
    ''' <summary>
    ''' Composite format string paired with _defaultUnitThousand: three decimals in thousands mode,
    ''' two otherwise.
    ''' </summary>
    Private _unitThousandFormatString As String
    ''' <summary>
    ''' Copy of the isDeposite argument. CreateStringTableV2 reads it to decide which of its two
    ''' lists receives an item, so it must be set before those calls.
    ''' </summary>
    Private _isDeposite As Boolean

    ''' <summary>
    ''' Identifier passed to the item list lookup in both public functions.
    ''' </summary>
    Private Property _manProcID As Guid

    ''' <summary>
    ''' Only stores the identifier; nothing is loaded until a public function runs.
    ''' </summary>
    Public Sub New(manprocID As Guid)
        Me._manProcID = manprocID
    End Sub

    ''' <summary>
    ''' Returns rows for one of two views that exclude each other. With isDeposite False, only items
    ''' without a named mortgagee are listed, plus account and cash money. With isDeposite True,
    ''' only items with a named mortgagee are listed and money is left out. Each category goes
    ''' through CreateStringTableV2 and then CreateStringTable, which appends rows and feeds the
    ''' totals. A closing row shows either a single not-found line or the four totals. Every call
    ''' resets the totals and reads the unit setting again.
    ''' </summary>
    Public Function GetPersonalItemTable(Optional isDeposite As Boolean = False) As String

        ' Paired buckets filled by CreateStringTableV2; in any one call only the list matching the
        ' mode receives items, so the other list of each pair stays empty.
        Dim carsWithoutMortgage As New ArrayList()
        Dim carsWithMortgage As New ArrayList()
        Dim trucksWithoutMortgage As New ArrayList()
        Dim trucksWithMortgage As New ArrayList()
        Dim motorsWithoutMortgage As New ArrayList()
        Dim motorsWithMortgage As New ArrayList()
        Dim agroWithoutMortgage As New ArrayList()
        Dim agroWithMortgage As New ArrayList()
        Dim boatsWithoutMortgage As New ArrayList()
        Dim boatsWithMortgage As New ArrayList()
        Dim aircraftWithoutMortgage As New ArrayList()
        Dim aircraftWithMortgage As New ArrayList()
        Dim otherTransportWithoutMortgage As New ArrayList()
        Dim otherTransportWithMortgage As New ArrayList()
        Dim shareWithoutMortgage As New ArrayList()
        Dim shareWithMortgage As New ArrayList()
        Dim securitiesWithoutMortgage As New ArrayList()
        Dim securitiesWithMortgage As New ArrayList()
        Dim debtorWithoutMortgage As New ArrayList()
        Dim debtorWithMortgage As New ArrayList()
        Dim exclusiveRightsWithoutMortgage As New ArrayList()
        Dim exclusiveRightsWithMortgage As New ArrayList()
        Dim soilsWithMortgage As New ArrayList()
        Dim soilsWithoutMortgage As New ArrayList()
        Dim housesWithMortgage As New ArrayList()
        Dim housesWithoutMortgage As New ArrayList()
        Dim flatsWithMortgage As New ArrayList()
        Dim flatsWithoutMortgage As New ArrayList()
        Dim garageWithMortgage As New ArrayList()
        Dim garageWithoutMortgage As New ArrayList()
        Dim otherRealtyWithMortgage As New ArrayList()
        Dim otherRealtyWithoutMortgage As New ArrayList()
        Dim jewelryWithoutMortgage As New ArrayList()
        Dim jewelryWithMortgage As New ArrayList()
        Dim artWithoutMortgage As New ArrayList()
        Dim artWithMortgage As New ArrayList()
        Dim professionalWithoutMortgage As New ArrayList()
        Dim professionalWithMortgage As New ArrayList()
        Dim otherValuableWithoutMortgage As New ArrayList()
        Dim otherValuableWithMortgage As New ArrayList()
        Dim customWithoutMortgage As New ArrayList()
        Dim customWithMortgage As New ArrayList()

        ' Per-category inputs filled by CreateDsForPersonTable from the deserialized JSON; each
        ' element is read by key through late binding.
        Dim soilItems As New List(Of Object)()
        Dim houseItems As New List(Of Object)()
        Dim flatItems As New List(Of Object)()
        Dim garageItems As New List(Of Object)()
        Dim otherRealtyItems As New List(Of Object)()
        Dim carItems As New List(Of Object)()
        Dim truckItems As New List(Of Object)()
        Dim motorItems As New List(Of Object)()
        Dim agroItems As New List(Of Object)()
        Dim boatItems As New List(Of Object)()
        Dim aircraftItems As New List(Of Object)()
        Dim otherTransportItems As New List(Of Object)()
        Dim moneyAccountItems As New List(Of Object)()
        Dim moneyHomeItems As New List(Of Object)()
        Dim shareItems As New List(Of Object)()
        Dim securitiesItems As New List(Of Object)()
        Dim jewelryItems As New List(Of Object)()
        Dim artItems As New List(Of Object)()
        Dim professionalItems As New List(Of Object)()
        Dim otherValuableItems As New List(Of Object)()
        Dim debtorItems As New List(Of Object)()
        Dim exclusiveRightsItems As New List(Of Object)()
        Dim customItems As New List(Of Object)()

        ' Routing into the category lists must finish before any rendering, because every section
        ' below reads these lists.
        Dim tbl As ItemListDS = Data.BO.ItemListBO.GetItemListForIG(Me._manProcID)
        Call CreateDsForPersonTable(soilItems, houseItems, flatItems, garageItems, otherRealtyItems,
            carItems, truckItems, motorItems, agroItems, boatItems, aircraftItems, otherTransportItems,
            moneyAccountItems, moneyHomeItems, shareItems, securitiesItems,
            jewelryItems, artItems, professionalItems, otherValuableItems,
            debtorItems, exclusiveRightsItems, customItems, tbl)

        ' The totals are fields rather than locals because CreateStringTable and AddSummary add to
        ' them; resetting them here keeps amounts from an earlier call on the same instance out of
        ' this one.
        Dim sb = New StringBuilder
        _allBalanceSum = 0.0
        _allBaseSum = 0.0
        _allHasMortgageBalanceSum = 0.0
        _allHasMortgageBaseSum = 0.0

        ' Must come before the first CreateStringTableV2 call, which reads _isDeposite instead of
        ' taking it as a parameter.
        _isDeposite = isDeposite

        ' Unit mode comes from the global settings here, whereas GetPersonalItemWithSummFUTable
        ' takes it as an argument; these format strings include a group separator.
        If OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical Then
            _defaultUnitThousand = 1000
            _unitThousandFormatString = "{0:#,0.000}"
        Else
            _defaultUnitThousand = 1
            _unitThousandFormatString = "{0:#,0.00}"
        End If

        ' Zero in the current format, used at the end to replace every centered dash cell.
        Dim def_nds As String = String.Format(_unitThousandFormatString, 0)
        ' Custom groups whose ids are matched against the custom items near the end.
        Dim groupDS As ItemGroupDS = Data.BO.ItemGroupBO.GetCustomGroupForPhysicList()

        ' Realty categories are split before the section check below, which depends on the filled
        ' lists.
        CreateStringTableV2(soilsWithMortgage, soilsWithoutMortgage, soilItems)
        CreateStringTableV2(housesWithMortgage, housesWithoutMortgage, houseItems)
        CreateStringTableV2(flatsWithMortgage, flatsWithoutMortgage, flatItems)
        CreateStringTableV2(garageWithMortgage, garageWithoutMortgage, garageItems)
        CreateStringTableV2(otherRealtyWithMortgage, otherRealtyWithoutMortgage, otherRealtyItems)

        ' The parent heading is written only when at least one subcategory has items, and
        ' CreateStringTable skips empty subcategories, so the heading always has at least one row
        ' under it.
        If Not isDeposite Then
            If (soilsWithoutMortgage.Count > 0) OrElse (housesWithoutMortgage.Count > 0) OrElse
               (flatsWithoutMortgage.Count > 0) OrElse (garageWithoutMortgage.Count > 0) OrElse
               (otherRealtyWithoutMortgage.Count > 0) Then
                sb.Append(
                    "<tr ><td><b>Недвижимое имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                ' Subcategories print in a fixed order; each title line is written only when its
                ' list has items.
                CreateStringTable(sb, soilsWithoutMortgage, "Земельные участки")
                CreateStringTable(sb, housesWithoutMortgage, "Жилые дома")
                CreateStringTable(sb, flatsWithoutMortgage, "Квартиры")
                CreateStringTable(sb, garageWithoutMortgage, "Гаражи")
                CreateStringTable(sb, otherRealtyWithoutMortgage, "Иное недвижимое имущество")
            End If
        End If

        ' Mirror of the block above for pledged items; because CreateStringTableV2 fills only the
        ' list that fits the mode, at most one of the two blocks can find items.
        If isDeposite Then
            If (soilsWithMortgage.Count > 0) OrElse (housesWithMortgage.Count > 0) OrElse
               (flatsWithMortgage.Count > 0) OrElse (garageWithMortgage.Count > 0) OrElse
               (otherRealtyWithMortgage.Count > 0) Then
                sb.Append(
                    "<tr ><td><b>Недвижимое имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                CreateStringTable(sb, soilsWithMortgage, "Земельные участки")
                CreateStringTable(sb, housesWithMortgage, "Жилые дома")
                CreateStringTable(sb, flatsWithMortgage, "Квартиры")
                CreateStringTable(sb, garageWithMortgage, "Гаражи")
                CreateStringTable(sb, otherRealtyWithMortgage, "Иное недвижимое имущество")
            End If
        End If

        ' Transport categories follow the same split-then-render pattern as realty.
        CreateStringTableV2(carsWithMortgage, carsWithoutMortgage, carItems)
        CreateStringTableV2(trucksWithMortgage, trucksWithoutMortgage, truckItems)
        CreateStringTableV2(motorsWithMortgage, motorsWithoutMortgage, motorItems)
        CreateStringTableV2(agroWithMortgage, agroWithoutMortgage, agroItems)
        CreateStringTableV2(boatsWithMortgage, boatsWithoutMortgage, boatItems)
        CreateStringTableV2(aircraftWithMortgage, aircraftWithoutMortgage, aircraftItems)
        CreateStringTableV2(otherTransportWithMortgage, otherTransportWithoutMortgage, otherTransportItems)

        If Not isDeposite Then
            If (carsWithoutMortgage.Count > 0) OrElse (trucksWithoutMortgage.Count > 0) _
                    OrElse (motorsWithoutMortgage.Count > 0) OrElse (agroWithoutMortgage.Count > 0) _
                    OrElse (boatsWithoutMortgage.Count > 0) OrElse (aircraftWithoutMortgage.Count > 0) OrElse
                    (otherTransportWithoutMortgage.Count > 0) Then
                sb.Append(
                    "<tr><td><b>Движимое имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                CreateStringTable(sb, carsWithoutMortgage, "Автомобили легковые")
                CreateStringTable(sb, trucksWithoutMortgage, "Автомобили грузовые")
                CreateStringTable(sb, motorsWithoutMortgage, "Мототранспортные средства")
                CreateStringTable(sb, agroWithoutMortgage, "Сельскохозяйственная техника")
                CreateStringTable(sb, boatsWithoutMortgage, "Водный транспорт")
                CreateStringTable(sb, aircraftWithoutMortgage, "Воздушный транспорт")
                CreateStringTable(sb, otherTransportWithoutMortgage, "Иные транспортные средства")
            End If
        End If

        If isDeposite Then
            If (carsWithMortgage.Count > 0) OrElse (trucksWithMortgage.Count > 0) OrElse (motorsWithMortgage.Count > 0) _
                    OrElse (agroWithMortgage.Count > 0) OrElse (boatsWithMortgage.Count > 0) OrElse
                    (aircraftWithMortgage.Count > 0) OrElse (otherTransportWithMortgage.Count > 0) Then
                sb.Append(
                    "<tr><td><b>Движимое имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                CreateStringTable(sb, carsWithMortgage, "Автомобили легковые")
                CreateStringTable(sb, trucksWithMortgage, "Автомобили грузовые")
                CreateStringTable(sb, motorsWithMortgage, "Мототранспортные средства")
                CreateStringTable(sb, agroWithMortgage, "Сельскохозяйственная техника")
                CreateStringTable(sb, boatsWithMortgage, "Водный транспорт")
                CreateStringTable(sb, aircraftWithMortgage, "Воздушный транспорт")
                CreateStringTable(sb, otherTransportWithMortgage, "Иные транспортные средства")
            End If
        End If

        ' Money is listed only in the unpledged view and bypasses CreateStringTableV2, so a
        ' mortgagee on a money item has no effect on it.
        If Not isDeposite Then
            If (moneyAccountItems.Count > 0) OrElse (moneyHomeItems.Count > 0) Then
                sb.Append("<tr ><td><b>Денежные средства, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")

                If moneyAccountItems.Count > 0 Then
                    sb.Append(
                        "<tr><td>Денежные средства на расчетных счетах:</td><td></td><td></td><td></td><td></td></tr>")

                    ' Each account item gets its own row. The balance goes to the first value
                    ' column when object_not_in_KM is false and to the third when it is true; the
                    ' remaining cells are dashes.
                    For Each item In moneyAccountItems
                        Dim currencyString As String = " "

                        ' currencyString stays a single space for roubles or a missing currency,
                        ' and otherwise becomes a space plus the encoded currency name. It is
                        ' appended after the formatted value and later decides whether the balance
                        ' counts toward the totals.
                        If item("valuta") IsNot Nothing AndAlso (item("valuta").Equals("Рубль") = False) Then
                            currencyString += HtmlText(item("valuta"))
                        End If
                        sb.Append("<tr><td>")
                        sb.Append(HtmlText(item("report_string")))
                        sb.Append("</td>")

                        ' Example in thousands mode: an unflagged balance of 125000 prints as 125
                        ' with three decimals followed by currencyString, with dashes in columns
                        ' three to five.
                        If Not item("object_not_in_KM") Then
                            If Not item("balance").Equals("") Then
                                sb.AppendFormat("<td align=""right"">{0}</td>",
                                    [String].Concat((String.Format(_unitThousandFormatString,
                                        CDDBL(item("balance")) / _defaultUnitThousand)), currencyString))
                            Else
                                sb.Append("<td align=""center"">-</td>")
                            End If
                            sb.Append(
                                "<td align=""center"">-</td><td align=""center"">-</td><td align=""center"">-</td></tr>")
                        Else
                            ' Flagged account items put the dash pair first so the balance lands
                            ' in the third column, which matches the flagged totals.
                            sb.Append("<td align=""center"">-</td><td align=""center"">-</td>")
                            If Not item("balance").Equals("") Then
                                sb.AppendFormat("<td align=""right"">{0}</td>",
                                    [String].Concat((String.Format(_unitThousandFormatString,
                                        CDDBL(item("balance")) / _defaultUnitThousand)), currencyString))
                            Else
                                sb.Append(
                                    "<td align=""center"">-</td>")
                            End If
                            sb.Append(
                                "<td align=""center"">-</td></tr>")
                        End If

                        ' Only rouble balances are summed. A foreign currency changes
                        ' currencyString, and a missing currency is excluded by the inner Nothing
                        ' check. Foreign balances are still shown, divided by the unit divisor,
                        ' but never reach the totals.
                        If currencyString.Equals(" ") Then
                            If item("valuta") IsNot Nothing Then
                                If item("object_not_in_KM") Then
                                    If Not item("balance").Equals("") Then
                                        _allHasMortgageBalanceSum += CDDBL(item("balance"))
                                    End If
                                Else
                                    If Not item("balance").Equals("") Then
                                        _allBalanceSum += CDDBL(item("balance"))
                                    End If
                                End If
                            End If
                        End If

                    Next
                End If
                ' Cash items are merged rather than listed one by one: they are grouped first by
                ' currency and then by report_string, so each distinct description per currency
                ' yields one row.
                If moneyHomeItems.Count > 0 Then
                    sb.Append("<tr><td>Наличные денежные средства:</td><td></td><td></td><td></td><td></td></tr>")
                    For Each groupByValuta In moneyHomeItems.GroupBy(Function(x) x("valuta"))
                        ' IIf evaluates both branches, so HtmlText runs even for roubles. The
                        ' rouble branch yields an empty string, and the check below uses that to
                        ' pick out rouble groups.
                        Dim currencyString As String = IIf(Object.Equals(groupByValuta.Key, "Рубль"), [String].Empty,
                                                 [String].Concat(" ", HtmlText(groupByValuta.Key)))
                        For Each groupbyreportstring In _
                            groupByValuta.GroupBy(
                                Function(x) x("report_string"))

                            sb.Append("<tr><td>" & HtmlText(groupbyreportstring.Key) & "</td>")

                            ' Flagged and unflagged balances of the group are summed separately,
                            ' into the third and first value columns. CDDBL is applied to every
                            ' balance, including empty ones, which it turns into ",00" before
                            ' parsing.
                            Dim summ As Double = groupbyreportstring.Where(Function(x) Not x("object_not_in_KM")).Sum(
                                Function(singlegroup) CDDBL(singlegroup("balance")))
                            Dim summhasMortgage As Double = groupbyreportstring.Where(Function(x) x("object_not_in_KM")).Sum(
                                Function(singlegroup) CDDBL(singlegroup("balance")))

                            ' Only rouble sums are added to the totals and divided for display.
                            ' Example in thousands mode: rouble balances 1500 and 2500 under one
                            ' description give summ 4000, the total grows by 4000, and the cell
                            ' shows 4 with three decimals. A foreign group of 1500 is shown as
                            ' 1500 with its currency name and is not totalled.
                            If String.IsNullOrEmpty(currencyString) Then
                                _allBalanceSum += summ
                                _allHasMortgageBalanceSum += summhasMortgage
                                summ = summ / _defaultUnitThousand
                                summhasMortgage = summhasMortgage / _defaultUnitThousand
                            End If

                            ' A zero sum is shown as a dash pair, which the final replacement
                            ' turns into formatted zeros.
                            If summ <> 0.0 Then
                                sb.Append(
                                    [String].Concat("<td align=""right"">",
                                                    String.Format(_unitThousandFormatString, CDbl(summ)),
                                                    String.Format("{0}</td><td align=""center"">-</td>", currencyString)))
                            Else
                                sb.Append(
                                    "<td align=""center"">-</td><td align=""center"">-</td>")
                            End If
                            ' Same rule for the flagged sum, which occupies the third column and
                            ' is followed by the closing dash cell.
                            If summhasMortgage <> 0.0 Then
                                sb.Append(
                                    [String].Concat("<td align=""right"">",
                                                    String.Format(_unitThousandFormatString,
                                                                  CDbl(summhasMortgage)),
                                                    String.Format("{0}</td><td align=""center"">-</td></tr>", currencyString)))
                            Else
                                sb.Append(
                                    "<td align=""center"">-</td><td align=""center"">-</td></tr>")
                            End If

                        Next
                    Next
                End If
            End If
        End If

        ' Shares, securities, debtors and exclusive rights print a bold heading through isB and
        ' have no parent section heading.
        CreateStringTableV2(shareWithMortgage, shareWithoutMortgage, shareItems)
        If isDeposite Then
            CreateStringTable(sb, shareWithMortgage, "Акции и иное участие в коммерческих организациях", True)
        Else
            CreateStringTable(sb, shareWithoutMortgage, "Акции и иное участие в коммерческих организациях", True)
        End If

        ' Securities pass isTotal, so CreateStringTable and AddSummary read total_cost and
        ' total_cost_appraiser instead of cost_FU and cost_appraiser.
        CreateStringTableV2(securitiesWithMortgage, securitiesWithoutMortgage, securitiesItems)
        If isDeposite Then
            CreateStringTable(sb, securitiesWithMortgage, "Ценные бумаги", True, True)
        Else
            CreateStringTable(sb, securitiesWithoutMortgage, "Ценные бумаги", True, True)
        End If

        ' Valuable property follows the realty pattern: split first, then one parent heading when
        ' any subcategory has items.
        CreateStringTableV2(jewelryWithMortgage, jewelryWithoutMortgage, jewelryItems)
        CreateStringTableV2(artWithMortgage, artWithoutMortgage, artItems)
        CreateStringTableV2(professionalWithMortgage, professionalWithoutMortgage, professionalItems)
        CreateStringTableV2(otherValuableWithMortgage, otherValuableWithoutMortgage, otherValuableItems)

        If Not isDeposite Then
            If (jewelryWithoutMortgage.Count > 0) OrElse (artWithoutMortgage.Count > 0) OrElse
               (professionalWithoutMortgage.Count > 0) OrElse (otherValuableWithoutMortgage.Count > 0) Then
                sb.Append(
                    "<tr><td><b>Ценное имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                CreateStringTable(sb, jewelryWithoutMortgage,
                                   "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши")
                CreateStringTable(sb, artWithoutMortgage, "Предметы искусства")
                CreateStringTable(sb, professionalWithoutMortgage, "Имущество, необходимое для профессиональных занятий")
                CreateStringTable(sb, otherValuableWithoutMortgage, "Иное ценное имущество")
            End If
        End If

        If isDeposite Then
            If (jewelryWithMortgage.Count > 0) OrElse (artWithMortgage.Count > 0) OrElse
               (professionalWithMortgage.Count > 0) OrElse (otherValuableWithMortgage.Count > 0) Then
                sb.Append(
                    "<tr><td><b>Ценное имущество, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>")
                CreateStringTable(sb, jewelryWithMortgage,
                                   "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши")
                CreateStringTable(sb, artWithMortgage, "Предметы искусства")
                CreateStringTable(sb, professionalWithMortgage, "Имущество, необходимое для профессиональных занятий")
                CreateStringTable(sb, otherValuableWithMortgage, "Иное ценное имущество")
            End If
        End If

        CreateStringTableV2(debtorWithMortgage, debtorWithoutMortgage, debtorItems)
        If isDeposite Then
            CreateStringTable(sb, debtorWithMortgage, "Дебиторская задолженность", True)
        Else
            CreateStringTable(sb, debtorWithoutMortgage, "Дебиторская задолженность", True)
        End If

        CreateStringTableV2(exclusiveRightsWithMortgage, exclusiveRightsWithoutMortgage, exclusiveRightsItems)
        If isDeposite Then
            CreateStringTable(sb, exclusiveRightsWithMortgage,
                              "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации",
                              True)
        Else
            CreateStringTable(sb, exclusiveRightsWithoutMortgage,
                              "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации",
                              True)
        End If

        ' Custom items are printed per group from the custom group list, and each group's heading
        ' is written on its first matching row. A row whose group id matches no group is split but
        ' never printed, though it still makes the not-found check below false.
        CreateStringTableV2(customWithMortgage, customWithoutMortgage, customItems)
        If (Not isDeposite AndAlso customWithoutMortgage.Count > 0) Then
            For Each group In groupDS.ItemGroup

                Dim counter As Integer = 0
                For Each row As Dictionary(Of String, Object) In customWithoutMortgage
                    ' AndAlso binds tighter than OrElse, so a row matches when either its group_id
                    ' key or its group key equals the group id text; the late-bound = compares the
                    ' stored value with the Guid string.
                    If row.ContainsKey("group_id") AndAlso row("group_id") = group.group_id.ToString() OrElse
                       row.ContainsKey("group") AndAlso row("group") = group.group_id.ToString() Then
                        ' counter only controls the heading. It is reset for each group, so a
                        ' group's heading appears once, and only if the group has a matching row.
                        If counter = 0 Then
                            sb.AppendFormat(
                                "<tr ><td><b>{0}, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>",
                                HtmlText(group.name))
                        End If
                        ' Columns follow the same order as CreateStringTable, cost_FU first and
                        ' cost_appraiser second, and AddSummary without total mode adds these same
                        ' two values to the matching totals.
                        CreateStringTableRow(sb, row("report_string"), row("cost_FU"), row("cost_appraiser"),
                                             row("object_not_in_KM"))
                        AddSummary(row, False)
                        counter += 1
                    End If
                Next
            Next

        End If
        ' Same per-group loop for the pledged view.
        If (isDeposite AndAlso customWithMortgage.Count > 0) Then
            For Each group In groupDS.ItemGroup

                Dim counter As Integer = 0
                For Each row As Dictionary(Of String, Object) In customWithMortgage
                    If row.ContainsKey("group_id") AndAlso row("group_id") = group.group_id.ToString() _
                            OrElse row.ContainsKey("group") AndAlso row("group") = group.group_id.ToString() Then
                        If counter = 0 Then
                            sb.AppendFormat(
                                "<tr ><td><b>{0}, в том числе:</b></td><td></td><td></td><td></td><td></td></tr>",
                                HtmlText(group.name))
                        End If
                        CreateStringTableRow(sb, row("report_string"), row("cost_FU"), row("cost_appraiser"),
                                             row("object_not_in_KM"))
                        AddSummary(row, False)
                        counter += 1

                    End If
                Next
            Next

        End If

        ' The emptiness test includes the two money lists, so a report holding only money items
        ' still gets a totals row; the pledged branch below leaves them out because money is not
        ' rendered there.
        If Not isDeposite Then
            If (soilsWithoutMortgage.Count = 0) AndAlso (housesWithoutMortgage.Count = 0) AndAlso
               (flatsWithoutMortgage.Count = 0) AndAlso (garageWithoutMortgage.Count = 0) AndAlso
               (otherRealtyWithoutMortgage.Count = 0) AndAlso (carsWithoutMortgage.Count = 0) AndAlso
               (trucksWithoutMortgage.Count = 0) AndAlso (motorsWithoutMortgage.Count = 0) _
                    AndAlso (agroWithoutMortgage.Count = 0) AndAlso (boatsWithoutMortgage.Count = 0) AndAlso
                    (aircraftWithoutMortgage.Count = 0) AndAlso (otherTransportWithoutMortgage.Count = 0) AndAlso
                    (shareWithoutMortgage.Count = 0) AndAlso (securitiesWithoutMortgage.Count = 0) AndAlso
                    (debtorWithoutMortgage.Count = 0) AndAlso (exclusiveRightsWithoutMortgage.Count = 0) AndAlso
                    (moneyAccountItems.Count = 0) AndAlso (moneyHomeItems.Count = 0) AndAlso
                    (jewelryWithoutMortgage.Count = 0) AndAlso (artWithoutMortgage.Count = 0) AndAlso
                    (professionalWithoutMortgage.Count = 0) AndAlso (otherValuableWithoutMortgage.Count = 0) AndAlso
                    (customWithoutMortgage.Count = 0) Then
                ' A single row spanning all five columns when nothing is listed.
                sb.Append("<tr><td colspan=""5"" align=""center"">Не выявлено</td></tr>")
            Else
                ' Each total is printed only when positive; otherwise a dash is written, which the
                ' replacement at the end turns into a formatted zero.
                sb.Append("<tr ><td><b>Всего имущества, не являющегося предметом залога</b></td>")
                If _allBalanceSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allBalanceSum / _defaultUnitThousand)))
                Else
                    sb.Append("<td align=""center"">-")
                End If
                sb.Append("</td>")
                If _allBaseSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allBaseSum / _defaultUnitThousand)))
                Else
                    sb.Append("<td align=""center"">-")
                End If
                sb.Append("</td>")
                If _allHasMortgageBalanceSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allHasMortgageBalanceSum / _defaultUnitThousand)))
                Else
                    sb.Append(
                        "<td align=""center"">-")
                End If
                sb.Append(
                    "</td>")
                If _allHasMortgageBaseSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allHasMortgageBaseSum / _defaultUnitThousand)))
                Else
                    sb.Append(
                        "<td align=""center"">-")
                End If
                sb.Append("</td></tr>")
            End If
        Else
            ' Pledged view: the same not-found check and totals row with a different label. The
            ' totals here come only from pledged items because only their lists were filled.
            If (soilsWithMortgage.Count = 0) AndAlso (housesWithMortgage.Count = 0) AndAlso
               (flatsWithMortgage.Count = 0) AndAlso (garageWithMortgage.Count = 0) AndAlso
               (otherRealtyWithMortgage.Count = 0) AndAlso (carsWithMortgage.Count = 0) AndAlso
               (trucksWithMortgage.Count = 0) AndAlso (motorsWithMortgage.Count = 0) _
                    AndAlso (agroWithMortgage.Count = 0) AndAlso (boatsWithMortgage.Count = 0) AndAlso
                    (aircraftWithMortgage.Count = 0) AndAlso (otherTransportWithMortgage.Count = 0) AndAlso
                    (shareWithMortgage.Count = 0) AndAlso (securitiesWithMortgage.Count = 0) AndAlso
                    (debtorWithMortgage.Count = 0) AndAlso (exclusiveRightsWithMortgage.Count = 0) AndAlso
                    (jewelryWithMortgage.Count = 0) AndAlso (artWithMortgage.Count = 0) AndAlso
                    (professionalWithMortgage.Count = 0) AndAlso (otherValuableWithMortgage.Count = 0) AndAlso
                    (customWithMortgage.Count = 0) Then
                sb.Append("<tr><td colspan=""5"" align=""center"">Не выявлено</td></tr>")
            Else
                sb.Append("<tr ><td><b>Всего имущества, являющегося предметом залога</b></td>")
                If _allBalanceSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allBalanceSum / _defaultUnitThousand)))
                Else
                    sb.Append("<td align=""center"">-")
                End If
                sb.Append("</td>")
                If _allBaseSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allBaseSum / _defaultUnitThousand)))
                Else
                    sb.Append("<td align=""center"">-")
                End If
                sb.Append("</td>")
                If _allHasMortgageBalanceSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allHasMortgageBalanceSum / _defaultUnitThousand)))
                Else
                    sb.Append(
                        "<td align=""center"">-")
                End If
                sb.Append(
                    "</td>")
                If _allHasMortgageBaseSum > 0.0 Then
                    sb.Append(
                        [String].Concat("<td align=""right"">",
                                        String.Format(_unitThousandFormatString,
                                                      _allHasMortgageBaseSum / _defaultUnitThousand)))
                Else
                    sb.Append(
                        "<td align=""center"">-")
                End If
                sb.Append("</td></tr>")
            End If
        End If

        ' Dash cells are written in two ways, whole or as an opening cell followed by a separate
        ' closing tag. Both produce the same text in the builder, so this replacement catches all
        ' of them. Every dash in the output therefore becomes a right-aligned zero, for example 0
        ' with three decimals in thousands mode.
        sb.Replace("<td align=""center"">-</td>", String.Format("<td align=""right"">{0}</td>", def_nds))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Turns a stored amount string into a Double by normalising it to a comma decimal separator
    ''' before CDbl. CDbl parses with the current culture, so the comma form relies on a culture
    ''' that uses a comma as its decimal separator. A Nothing argument fails on the first Contains
    ''' call.
    ''' </summary>
    Private Function CDDBL(ByVal s As String) As Double
        Dim res As Double
        ' Without a dot, a string containing a comma is parsed as is; otherwise ",00" is appended,
        ' so "250" becomes "250,00" and an empty string becomes ",00".
        If Not s.Contains(".") Then

            If s.Contains(",") Then
                res = CDbl(s)
            Else
                s += ",00"
                res = CDbl(s)
            End If

        Else
            'если в строке меньше двух точек
            Dim ii As Integer = s.IndexOf(".")
            ' With one dot, that dot becomes a comma: "12.5" becomes "12,5". With several dots,
            ' Remove keeps the text up to and including the first dot and drops everything after
            ' it through the last dot, then the dot becomes a comma: "1..5" becomes "1.5" and then
            ' "1,5". IIf evaluates Remove in both cases, and when ii equals ii2 the count of zero
            ' leaves the string unchanged.
            Dim ii2 As Integer = s.LastIndexOf(".")
            res = CDbl(IIf(ii = ii2, s.Replace(".", ","), s.Remove(ii + 1, ii2 - ii).Replace(".", ",")))

        End If
        Return res
    End Function

    ''' <summary>
    ''' Converts any value to text, with Nothing giving an empty string, and HTML-encodes it so item
    ''' text cannot break the table markup.
    ''' </summary>
    Private Function HtmlText(value As Object) As String
        Return WebUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Sorts one category into the pledged or the unpledged list according to the current mode. An
    ''' item counts as pledged when it has a mortgagee dictionary with a non-null name. Items that
    ''' do not match the mode are dropped, so after one call only one of the two lists has grown.
    ''' </summary>
    Private Sub CreateStringTableV2(ByRef withMortgage As ArrayList, ByRef withoutMortgage As ArrayList, items As Object)
        For Each item In items
            Dim mortgageGuid = String.Empty
            If item.ContainsKey("mortgagee") Then
                Try
                    ' If the mortgagee value is not a dictionary, the cast throws, the empty Catch
                    ' swallows the exception, and the item is treated as having no mortgagee.
                    Dim dict = DirectCast(item("mortgagee"), Dictionary(Of String, Object))
                    If dict.ContainsKey("name") Then
                        Dim mortgagee As Object = Nothing
                        If (dict.TryGetValue("name", mortgagee)) AndAlso (Not mortgagee Is Nothing) Then

                            mortgageGuid = mortgagee.ToString()
                        End If
                    End If

                Catch
                End Try
            End If

            ' Example: with _isDeposite False, an item whose mortgagee name is filled goes into
            ' neither list.
            If Not _isDeposite AndAlso String.IsNullOrEmpty(mortgageGuid) Then
                withoutMortgage.Add(item)
            End If
            If _isDeposite AndAlso Not String.IsNullOrEmpty(mortgageGuid) Then
                withMortgage.Add(item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a subcategory heading, bold when isB is set, followed by one row per item, and adds
    ''' each item to the totals. Nothing is written for an empty list. isTotal switches the keys
    ''' read to total_cost and total_cost_appraiser.
    ''' </summary>
    Private Sub CreateStringTable(ByRef sb As StringBuilder, list As ArrayList,
                                  title As String,
                                  Optional isB As Boolean = False, Optional isTotal As Boolean = False)
        ' costAppraiserKey holds cost_FU and is passed as the first value column, while costFUKey
        ' holds cost_appraiser and goes second. AddSummary uses the same assignment, so each
        ' printed column and its total read the same key.
        Dim costFUKey = "cost_appraiser"
        Dim costAppraiserKey = "cost_FU"
        If isTotal Then
            costFUKey = "total_cost_appraiser"
            costAppraiserKey = "total_cost"
        End If

        If list.Count > 0 Then
            sb.AppendFormat("<tr><td>{0}{1}{2}:</td><td></td><td></td><td></td><td></td></tr>",
                            IIf(isB, "<b>", String.Empty), title, IIf(isB, "</b>", String.Empty))
            For Each item In list
                CreateStringTableRow(sb, item("report_string"), item(costAppraiserKey),
                                     item(costFUKey), item("object_not_in_KM"))
                ' Adds the two values just printed to the pair of totals that matches the row's
                ' flag.
                AddSummary(item, isTotal)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one five-column row: the description, then the cost and costAppraiser cells. These go
    ''' in columns two and three when notInKM is false, or in columns four and five when it is true,
    ''' with the other pair as dashes. An empty value or a literal dash prints as a dash cell; other
    ''' values go through CDDBL and the unit divisor.
    ''' </summary>
    Private Sub CreateStringTableRow(ByRef sb As StringBuilder, str As String, cost As String, costAppraiser As String,
                                     notInKM As Boolean)
        sb.AppendFormat("<tr><td>{0}</td>", HtmlText(str))

        ' The leading dash pair shifts the values into the last two columns.
        If notInKM Then
            sb.Append("<td align=""center"">-</td><td align=""center"">-</td>")
        End If

        ' A literal dash counts as empty, so values already marked missing are never passed to
        ' CDDBL.
        If String.IsNullOrEmpty(cost) OrElse cost.Equals("-") Then
            sb.Append(
                "<td align=""center"">-</td>")
        Else
            sb.AppendFormat("<td align=""right"">{0}</td>",
                            String.Format(_unitThousandFormatString, CDDBL(cost) / _defaultUnitThousand))
        End If
        If String.IsNullOrEmpty(costAppraiser) OrElse costAppraiser.Equals("-") Then
            sb.Append(
                "<td align=""center"">-</td>")
        Else
            sb.AppendFormat("<td align=""right"">{0}</td>",
                            String.Format(_unitThousandFormatString, CDDBL(costAppraiser) / _defaultUnitThousand))
        End If

        ' Unflagged rows close with the trailing dash pair instead.
        If notInKM Then
            sb.Append("</tr>")
        Else
            sb.Append(
                "<td align=""center"">-</td><td align=""center"">-</td></tr>")
        End If
    End Sub

    ''' <summary>
    ''' Adds an item's two cost values, in raw units, either to the unflagged pair of totals or to
    ''' the flagged pair, chosen by object_not_in_KM. Empty values and a literal dash are skipped,
    ''' matching the dash cells CreateStringTableRow prints for them. Example: an unflagged item
    ''' with cost_FU 300000 and cost_appraiser 250000 adds 300000 to _allBalanceSum and 250000 to
    ''' _allBaseSum.
    ''' </summary>
    Private Sub AddSummary(item As Object, Optional isTotal As Boolean = False)
        Dim costFUKey = "cost_appraiser"
        Dim costAppraiserKey = "cost_FU"
        If isTotal Then
            costFUKey = "total_cost_appraiser"
            costAppraiserKey = "total_cost"
        End If
        ' Late-bound test of the flag; the stored value is used as a Boolean.
        If item("object_not_in_KM") Then
            If Not String.IsNullOrEmpty(item(costAppraiserKey)) AndAlso _
                (Not item(costAppraiserKey).Equals("-")) Then
                _allHasMortgageBalanceSum += CDDBL(item(costAppraiserKey))
            End If
            If Not String.IsNullOrEmpty(item(costFUKey)) AndAlso (Not item(costFUKey).Equals("-")) Then
                _allHasMortgageBaseSum += CDDBL(item(costFUKey))
            End If

        Else
            If Not String.IsNullOrEmpty(item(costAppraiserKey)) AndAlso (Not item(costAppraiserKey).Equals("-")) Then
                _allBalanceSum += CDDBL(item(costAppraiserKey))
            End If
            If Not String.IsNullOrEmpty(item(costFUKey)) AndAlso (Not item(costFUKey).Equals("-")) Then
                _allBaseSum += CDDBL(item(costFUKey))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds numbered three-column rows (number, description, value) and a closing total row. It
    ''' lists only items whose object_not_in_KM flag is false and ignores mortgagees. counter runs
    ''' across every section. _allBalanceSum is passed by reference to AddItemListInTable, so its
    ''' additions land in the field that the total row prints.
    ''' </summary>
    Public Function GetPersonalItemWithSummFUTable(isUnitThousand As Boolean) As String
        Dim counter As Integer = 1

        Dim soilItems As New List(Of Object)
        Dim houseItems As New List(Of Object)
        Dim flatItems As New List(Of Object)
        Dim garageItems As New List(Of Object)
        Dim otherRealtyItems As New List(Of Object)
        Dim carItems As New List(Of Object)
        Dim truckItems As New List(Of Object)
        Dim motorItems As New List(Of Object)
        Dim agroItems As New List(Of Object)
        Dim boatItems As New List(Of Object)
        Dim aircraftItems As New List(Of Object)
        Dim otherTransportItems As New List(Of Object)
        Dim moneyAccountItems As New List(Of Object)
        Dim moneyHomeItems As New List(Of Object)
        Dim shareItems As New List(Of Object)
        Dim securitiesItems As New List(Of Object)
        Dim jewelryItems As New List(Of Object)
        Dim artItems As New List(Of Object)
        Dim professionalItems As New List(Of Object)
        Dim otherValuableItems As New List(Of Object)
        Dim debtorItems As New List(Of Object)
        Dim exclusiveRightsItems As New List(Of Object)
        Dim customItems As New List(Of Object)

        Dim tbl As ItemListDS = Data.BO.ItemListBO.GetItemListForIG(Me._manProcID)
        Call CreateDsForPersonTable(soilItems, houseItems, flatItems, garageItems, otherRealtyItems,
            carItems, truckItems, motorItems, agroItems, boatItems, aircraftItems, otherTransportItems,
            moneyAccountItems, moneyHomeItems, shareItems, securitiesItems,
            jewelryItems, artItems, professionalItems, otherValuableItems,
            debtorItems, exclusiveRightsItems, customItems, tbl)

        Dim sb = New StringBuilder
        ' Only this total is reset and printed here; the other sum fields may still be written by
        ' AddSummary and the money code, but this function never reads them.
        _allBalanceSum = 0.0

        ' The caller chooses thousands mode, and these formats have no group separator, unlike
        ' those in GetPersonalItemTable.
        If isUnitThousand Then
            _defaultUnitThousand = 1000
            _unitThousandFormatString = "{0:0.000}"
        Else
            _defaultUnitThousand = 1
            _unitThousandFormatString = "{0:0.00}"
        End If

        ' Custom groups drive the custom-item loop near the end.
        Dim groupDS As ItemGroupDS = Data.BO.ItemGroupBO.GetCustomGroupForPhysicList()

        ' Realty and transport come first; each call numbers its rows from the shared counter and
        ' adds cost_FU to the total.
        AddItemListInTable(sb, counter, _allBalanceSum, soilItems)
        AddItemListInTable(sb, counter, _allBalanceSum, houseItems)
        AddItemListInTable(sb, counter, _allBalanceSum, flatItems)
        AddItemListInTable(sb, counter, _allBalanceSum, garageItems)
        AddItemListInTable(sb, counter, _allBalanceSum, otherRealtyItems)
        AddItemListInTable(sb, counter, _allBalanceSum, carItems)
        AddItemListInTable(sb, counter, _allBalanceSum, truckItems)
        AddItemListInTable(sb, counter, _allBalanceSum, motorItems)
        AddItemListInTable(sb, counter, _allBalanceSum, agroItems)
        AddItemListInTable(sb, counter, _allBalanceSum, boatItems)
        AddItemListInTable(sb, counter, _allBalanceSum, aircraftItems)
        AddItemListInTable(sb, counter, _allBalanceSum, otherTransportItems)

        ' Money rows are written here directly rather than through AddItemListInTable because of
        ' the currency handling.
        If moneyAccountItems.Count > 0 OrElse moneyHomeItems.Count > 0 Then
            If moneyAccountItems.Count > 0 Then
                For Each item In moneyAccountItems
                    ' Each unflagged account item gets one numbered row; flagged items are skipped
                    ' and do not advance counter.
                    If Not item("object_not_in_KM") Then
                        Dim currencyString As String = " "
                        If item("valuta") IsNot Nothing AndAlso Not item("valuta").Equals("Рубль") Then
                            currencyString += HtmlText(item("valuta"))
                        End If
                        sb.AppendFormat("<tr><td>{0}</td><td>", counter)
                        sb.Append(HtmlText(item("report_string")))
                        sb.Append("</td>")
                        If Not item("balance").Equals("") Then
                            sb.AppendFormat("<td align=""center"">{0}</td>",
                                            String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & currencyString)
                        Else
                            sb.Append("<td align=""center"">-</td>")
                        End If
                        ' Only balances with a known rouble currency reach the total; foreign
                        ' balances are shown with their currency name but are not summed.
                        If currencyString.Equals(" ") AndAlso item("valuta") IsNot Nothing Then
                            If item("object_not_in_KM") Then
                                If Not item("balance").Equals("") Then
                                    _allHasMortgageBalanceSum += CDDBL(item("balance"))
                                End If
                            ElseIf Not item("balance").Equals("") Then
                                _allBalanceSum += CDDBL(item("balance"))
                            End If
                        End If
                        counter += 1
                    End If
                Next
            End If
            If moneyHomeItems.Count > 0 Then
                ' A single cash item gets its own row: a generic label when it has a currency and
                ' an empty description, otherwise its report_string.
                If moneyHomeItems.Count = 1 Then
                    For Each item In moneyHomeItems
                        If Not item("object_not_in_KM") Then
                            Dim currencyString As String = " "
                            If item("valuta") IsNot Nothing AndAlso Not item("valuta").Equals("Рубль") Then
                                currencyString += HtmlText(item("valuta"))
                            End If
                            If item("valuta") IsNot Nothing AndAlso item("description").Equals("") Then
                                sb.AppendFormat("<tr><td>{0}</td><td>", counter)
                                sb.Append("Наличные денежные средства:")
                                sb.Append("</td>")
                                If Not item("balance").Equals("") Then
                                    sb.AppendFormat("<td align=""center"">{0}</td>",
                                                    String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & currencyString)
                                Else
                                    sb.Append("<td align=""center"">-</td>")
                                End If
                                sb.Append("</tr>")
                            Else
                                sb.Append("<tr><td>" & counter & "</td><td>" & HtmlText(item("report_string")) & "</td>")
                                If Not item("balance").Equals("") Then
                                    sb.AppendFormat("<td align=""center"">{0}</td>",
                                                    String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & currencyString)
                                Else
                                    sb.Append("<td align=""center"">-</td>")
                                End If
                                sb.Append("</tr>")
                            End If
                            If currencyString.Equals(" ") Then
                                If item("object_not_in_KM") Then
                                    If Not item("balance").Equals("") Then
                                        _allHasMortgageBalanceSum += CDDBL(item("balance"))
                                    End If
                                ElseIf Not item("balance").Equals("") Then
                                    _allBalanceSum += CDDBL(item("balance"))
                                End If
                            End If
                            counter += 1
                        End If
                    Next
                Else
                    ' With several cash items, unflagged ones are bucketed by currency (rouble,
                    ' dollar, euro or other) and by whether description is empty. Undescribed
                    ' items of the three named currencies are merged into one row per currency.
                    ' Each other-currency item and each described item gets its own row.
                    Dim roubleItems As New ArrayList()
                    Dim roubleDescribedItems As New ArrayList()
                    Dim dollarItems As New ArrayList()
                    Dim dollarDescribedItems As New ArrayList()
                    Dim euroItems As New ArrayList()
                    Dim euroDescribedItems As New ArrayList()
                    Dim otherCurrencyItems As New ArrayList()
                    Dim otherCurrencyDescribedItems As New ArrayList()

                    ' Flagged cash items go into no bucket, so they appear nowhere in this table.
                    For Each item In moneyHomeItems
                        If Not item("object_not_in_KM") Then
                            If item("valuta") IsNot Nothing AndAlso item("valuta").Equals("Рубль") Then
                                If item("description").Equals("") Then
                                    roubleItems.Add(item)
                                Else
                                    roubleDescribedItems.Add(item)
                                End If
                            ElseIf item("valuta") IsNot Nothing AndAlso item("valuta").Equals("Доллар") Then
                                If item("description").Equals("") Then
                                    dollarItems.Add(item)
                                Else
                                    dollarDescribedItems.Add(item)
                                End If
                            ElseIf item("valuta") IsNot Nothing AndAlso item("valuta").Equals("Евро") Then
                                If item("description").Equals("") Then
                                    euroItems.Add(item)
                                Else
                                    euroDescribedItems.Add(item)
                                End If
                            ElseIf item("description").Equals("") Then
                                otherCurrencyItems.Add(item)
                            Else
                                otherCurrencyDescribedItems.Add(item)
                            End If
                        End If
                    Next

                    If roubleItems.Count > 0 OrElse roubleDescribedItems.Count > 0 OrElse dollarItems.Count > 0 OrElse
                       dollarDescribedItems.Count > 0 OrElse euroItems.Count > 0 OrElse euroDescribedItems.Count > 0 OrElse
                       otherCurrencyItems.Count > 0 OrElse otherCurrencyDescribedItems.Count > 0 Then
                        ' Merged rouble row: balances are summed raw, the total grows by the sum,
                        ' and the cell shows the sum divided by the unit divisor. Example in
                        ' thousands mode: 20000 and 30000 give one row showing 50 with three
                        ' decimals and add 50000 to the total.
                        If roubleItems.Count > 0 Then
                            Dim roubleSum As Double = 0.0
                            sb.Append("<tr><td>" & counter & "<td>Наличные денежные средства</td>")
                            For Each item In roubleItems
                                If Not item("balance").Equals("") Then
                                    roubleSum += CDDBL(item("balance"))
                                End If
                            Next
                            If roubleSum <> 0.0 Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, roubleSum / _defaultUnitThousand) & "</td>")
                                _allBalanceSum += roubleSum
                            Else
                                sb.Append("<td align=""center"">-</td>")
                            End If
                            counter += 1
                        End If
                        ' Described rouble items are listed one by one, and each is added to the
                        ' total.
                        For Each item In roubleDescribedItems
                            sb.Append("<tr><td>" & counter & "</td><td>" & HtmlText(item("report_string")) & "</td>")
                            If Not item("balance").Equals("") Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand))
                            Else
                                sb.Append("<td align=""center"">-")
                            End If
                            sb.Append("</td></tr>")
                            If item("object_not_in_KM") Then
                                If Not item("balance").Equals("") Then
                                    _allHasMortgageBalanceSum += CDDBL(item("balance"))
                                End If
                            ElseIf Not item("balance").Equals("") Then
                                _allBalanceSum += CDDBL(item("balance"))
                            End If
                            counter += 1
                        Next
                        ' Dollar and euro rows, merged or described, carry the currency name after
                        ' the value but never add to the total.
                        If dollarItems.Count > 0 Then
                            sb.Append("<tr><td>" & counter & "</td><td>Наличные денежные средства</td>")
                            Dim dollarSum As Double = 0.0
                            For Each item In dollarItems
                                If Not item("balance").Equals("") Then
                                    dollarSum += CDDBL(item("balance"))
                                End If
                            Next
                            If dollarSum <> 0.0 Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, dollarSum / _defaultUnitThousand) & " Доллар</td>")
                            Else
                                sb.Append("<td align=""center"">-</td>")
                            End If
                            counter += 1
                        End If
                        For Each item In dollarDescribedItems
                            sb.Append("<tr><td>" & counter & "</td><td>" & HtmlText(item("report_string")) & "</td>")
                            If Not item("balance").Equals("") Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & " Доллар")
                            Else
                                sb.Append("<td align=""center"">-")
                            End If
                            sb.Append("</td></tr>")
                            counter += 1
                        Next
                        If euroItems.Count > 0 Then
                            sb.Append("<tr><td>" & counter & "<td>Наличные денежные средства</td>")
                            Dim euroSum As Double = 0.0
                            For Each item In euroItems
                                If Not item("balance").Equals("") Then
                                    euroSum += CDDBL(item("balance"))
                                End If
                            Next
                            If euroSum <> 0.0 Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDbl(euroSum) / _defaultUnitThousand) & " Евро</td>")
                            Else
                                sb.Append("<td align=""center"">-</td>")
                            End If
                            counter += 1
                        End If
                        For Each item In euroDescribedItems
                            sb.Append("<tr><td>" & counter & "</td><td>" & HtmlText(item("report_string")) & "</td>")
                            If Not item("balance").Equals("") Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & " Евро")
                            Else
                                sb.Append("<td align=""center"">-")
                            End If
                            sb.Append("</td></tr>")
                            counter += 1
                        Next
                        ' Other-currency items are not merged; each undescribed one is labelled
                        ' with its own currency name.
                        If otherCurrencyItems.Count > 0 Then
                            For Each item In otherCurrencyItems
                                sb.Append("<tr><td>" & counter & "</td><td>Наличные денежные средства, " & HtmlText(item("valuta")) & "</td>")
                                If Not item("balance").Equals("") Then
                                    sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & " " & HtmlText(item("valuta")) & "</td>")
                                    sb.Append("</tr>")
                                Else
                                    sb.Append("<td align=""center"">-</td></tr>")
                                End If
                                counter += 1
                            Next
                        End If
                        For Each item In otherCurrencyDescribedItems
                            sb.Append("<tr><td>" & counter & "</td><td>" & HtmlText(item("report_string")) & "</td>")
                            If Not item("balance").Equals("") Then
                                sb.Append("<td align=""center"">" & String.Format(_unitThousandFormatString, CDDBL(item("balance")) / _defaultUnitThousand) & " " & HtmlText(item("valuta")))
                            Else
                                sb.Append("<td align=""center"">-")
                            End If
                            sb.Append("</td></tr>")
                            counter += 1
                        Next
                    End If
                End If
            End If
        End If

        ' Shares onward, with securities reading total_cost instead of cost_FU.
        AddItemListInTable(sb, counter, _allBalanceSum, shareItems)
        AddItemListInTable(sb, counter, _allBalanceSum, securitiesItems, True)
        AddItemListInTable(sb, counter, _allBalanceSum, jewelryItems)
        AddItemListInTable(sb, counter, _allBalanceSum, artItems)
        AddItemListInTable(sb, counter, _allBalanceSum, professionalItems)
        AddItemListInTable(sb, counter, _allBalanceSum, otherValuableItems)
        AddItemListInTable(sb, counter, _allBalanceSum, debtorItems)
        AddItemListInTable(sb, counter, _allBalanceSum, exclusiveRightsItems)

        ' Custom items are listed per group, matched on the group_id key only. The name key is
        ' used as the description, and the cost_FU text is printed as stored, neither divided nor
        ' formatted. AddSummary then adds cost_FU to _allBalanceSum, so the total uses the raw
        ' amount while the cell shows the stored text.
        For Each group In groupDS.ItemGroup

            Dim totalCount As Integer = 0

            For Each row As Object In customItems
                If Not row("object_not_in_KM") Then
                    If row.ContainsKey("group_id") AndAlso row("group_id") = group.group_id.ToString() Then
                        sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""center"">{2}</td></tr>", counter,
                                        HtmlText(row("name")), HtmlText(row("cost_FU")))
                        AddSummary(row)
                        totalCount += 1
                        counter += 1
                    End If
                End If
            Next

        Next
        ' The total row's label spans the first two columns, and the total is divided by the unit
        ' divisor; a zero or negative total shows a dash. Unlike GetPersonalItemTable, no
        ' dash-to-zero replacement is done here.
        sb.Append("<tr><td colspan=""2"">Итого:</td>")
        If _allBalanceSum > 0.0 Then
            sb.Append("<td align=""center"">" &
                      String.Format(_unitThousandFormatString, CDbl(_allBalanceSum.ToString()) / _defaultUnitThousand))
        Else
            sb.Append(
                "<td align=""center"">-")
        End If
        sb.Append(
                       "</td></tr>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Appends one numbered row per unflagged item with its cost_FU value, or total_cost when
    ''' isTotal is set, and adds the raw value to summ. count and summ are ByRef, so the caller's
    ''' counter and total advance. An empty cost leaves the value cell empty and adds nothing.
    ''' </summary>
    Private Sub AddItemListInTable(ByRef sb As StringBuilder, ByRef count As Integer, ByRef summ As Double,
                                   list As Object, Optional isTotal As Boolean = False)
        Dim costFUKey = "cost_FU"
        If isTotal Then
            costFUKey = "total_cost"

        End If
        For Each itm In list

            If Not itm("object_not_in_KM") Then
                Dim costSTR As String = String.Empty
                ' Example in thousands mode: a cost_FU of "1500000" prints as 1500 with three
                ' decimals and adds 1500000 to summ.
                If Not itm(costFUKey).ToString().Equals(String.Empty) Then
                    costSTR = String.Format(_unitThousandFormatString,
                                            CDDBL(itm(costFUKey)) / _defaultUnitThousand)
                    summ += CDDBL(itm(costFUKey))
                End If

                sb.AppendFormat("<tr><td>{0}</td><td>{1}</td><td align=""center"">{2}</td></tr>", count,
                                HtmlText(itm("report_string")),
                                costSTR)
                count += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routes every row of the item list into a category list. Each row's json text is deserialized
    ''' with JavaScriptSerializer, which yields a Dictionary(Of String, Object) for a JSON object.
    ''' The row's group_id is compared with the system group Guids. Within realty, transport and
    ''' valuables the numeric type field picks the subcategory, and for cash the vid field does. The
    ''' lists are only added to, never replaced, so the caller's lists receive the items.
    ''' </summary>
    Private Sub CreateDsForPersonTable(ByRef soilItems As List(Of Object), ByRef houseItems As List(Of Object),
                                       ByRef flatItems As List(Of Object), ByRef garageItems As List(Of Object),
                                       ByRef otherRealtyItems As List(Of Object),
                                       ByRef carItems As List(Of Object), ByRef truckItems As List(Of Object),
                                       ByRef motorItems As List(Of Object), ByRef agroItems As List(Of Object),
                                       ByRef boatItems As List(Of Object), ByRef aircraftItems As List(Of Object),
                                       ByRef otherTransportItems As List(Of Object),
                                       ByRef moneyAccountItems As List(Of Object), ByRef moneyHomeItems As List(Of Object),
                                       ByRef shareItems As List(Of Object), ByRef securitiesItems As List(Of Object),
                                       ByRef jewelryItems As List(Of Object), ByRef artItems As List(Of Object),
                                       ByRef professionalItems As List(Of Object), ByRef otherValuableItems As List(Of Object),
                                       ByRef debtorItems As List(Of Object), ByRef exclusiveRightsItems As List(Of Object),
                                       ByRef customItems As List(Of Object), tbl As ItemListDS)

        ' CInt(json("type").ToString) below needs a type key on realty, transport and valuable
        ' items, and cash items need a vid key; a missing key throws.
        For Each itemListRow As ItemListDS.ItemListRow In tbl.ItemList
            Dim serializer As Web.Script.Serialization.JavaScriptSerializer = New Web.Script.Serialization.JavaScriptSerializer()
            Dim json As Object = serializer.DeserializeObject(itemListRow.json)
            Dim group_id As Guid = itemListRow.group_id
            ' A type value with no matching Case is dropped and appears in no section; the same
            ' holds in the transport and valuable branches.
            If group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ImmovableProperty) Then
                'Недвижимое имущество
                Select Case CInt(json("type").ToString)
                    Case 0
                        'Земельный участок
                        soilItems.Add(json)
                    Case 1
                        'Жилые дома
                        houseItems.Add(json)
                    Case 2
                        'Квартиры
                        flatItems.Add(json)
                    Case 3
                        'Гаражи
                        garageItems.Add(json)
                    Case 4
                        'Иное недвижимое имущество
                        otherRealtyItems.Add(json)
                End Select
            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MovableProperty) Then
                'Транспортные средства
                Select Case CInt(json("type").ToString)
                    Case 0
                        'Автомобили легковые
                        carItems.Add(json)
                    Case 1
                        'Автомобили грузовые
                        truckItems.Add(json)
                    Case 2
                        'Мототранспортные средства
                        motorItems.Add(json)
                    Case 3
                        'Сельскохозяйственная техника
                        agroItems.Add(json)
                    Case 4
                        'Водный транспорт
                        boatItems.Add(json)
                    Case 5
                        'Воздушный транспорт
                        aircraftItems.Add(json)
                    Case 6
                        'Иные транспортные средства
                        otherTransportItems.Add(json)
                End Select

            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Cash) Then
                'Денежные средства
                If CInt(json("vid").ToString) = 0 Then
                    ' vid 0 sends the item to the account list, and any other value sends it to
                    ' the cash list; the two lists are rendered differently.
                    moneyAccountItems.Add(json)
                Else
                    moneyHomeItems.Add(json)
                End If

            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Shares) Then
                'Акции
                shareItems.Add(json)
            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.OtherSecurities) Then
                'Ценные бумаги
                securitiesItems.Add(json)
            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.ValuableProperty) Then
                'Ценное имущество
                Select Case CInt(json("type").ToString)
                    Case 0
                        jewelryItems.Add(json)
                    Case 1
                        artItems.Add(json)
                    Case 2
                        professionalItems.Add(json)
                    Case 3
                        otherValuableItems.Add(json)
                End Select
            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.Receivables) Then
                'Дебиторка
                debtorItems.Add(json)
            ElseIf group_id = DBCommon.GetGuid(DBCommon.SystemPersonalItemGroups.MeansOfIndividualization) Then
                'Исключительные права
                exclusiveRightsItems.Add(json)
            Else
                ' Any group not matched above is treated as custom and is printed only if its id
                ' appears in the custom group list.
                customItems.Add(json)
            End If
        Next
    End Sub

End Class
