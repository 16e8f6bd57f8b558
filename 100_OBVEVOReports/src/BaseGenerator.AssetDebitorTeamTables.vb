' Builds HTML table-row fragments that a report template inserts into three tables: a fixed-asset
' list grouped by item group with subtotals and a grand total, a receivables table of debtors plus
' debt-type personal property with shares and received amounts, and a table of engaged specialists
' with their contracts. Each function reads its data through the business-object layer for the
' current ManProcID or ProcedureID and appends rows to its own StringBuilder. The functions share
' no state except the shared TimeProvider and the class logger, so they can be called in any
' order.
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.FA
Imports System.Web
Imports System.Text
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures
Imports log4net
Imports System.Security
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports System.Xml
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Domain.DebtorDebt
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports GARTARO.PersonalProperty.Core

Partial Public MustInherit Class BaseGenerator

    ''' <summary>
    ''' Shared, so replacing it, for example with a fixed clock in tests, changes the time source
    ''' for every generator in the process; GetDebitorTable reads its Now.
    ''' </summary>
    Public Shared TimeProvider As ITimeProvider = New SimpleTimeProvider()

#Region "Implementation"

#Region "Report building"

    ''' <returns>XML для шаблона</returns>
    Protected Function GetItemListFixedAssets() As String
        Dim s As New System.Text.StringBuilder
        Dim ic As Integer = 0
        ' Only indexes 1 and 2 are accumulated: 1 sums price_permanent of every listed row and 2
        ' sums it for rows on the balance sheet; index 0 stays zero.
        Dim tSum(2) As Double
        Dim tempGroupname As String = String.Empty
        ' These tables are keyed by the group display name g_name, not by group id, so two groups
        ' with the same name share one subtotal.
        Dim tSumByGroup As New Hashtable
        Dim tSum2ByGroup As New Hashtable
        Dim tCount As New Hashtable
        ' The group built from 16 and all its subgroups are collected so that their items are left
        ' out of this list.
        Dim realEstateGroup = Util.ConvertLongToGuid(16)
        Dim SubGroupID = ItemGroupBO.GetSubGroup(ManProcID, realEstateGroup).ItemGroup.Select(Function(it) it.g_id).ToList
        SubGroupID.Add(realEstateGroup)
        ' Groups are detected only when g_name changes between consecutive rows, so the cache
        ' order decides grouping; if a group reappears later it gets a second header, and its
        ' subtotal is cumulative because the hashtable entry is not reset.
        For Each row In ItemListCache.ItemList.Where(Function(it) Not SubGroupID.Contains(it.group_id))
            ' Rows whose is_available is null or false are skipped entirely and take no number.
            If Not row.Isis_availableNull AndAlso row.is_available Then
                ' A change of group closes the previous group with its subtotal row; for the very
                ' first row tempGroupname is still empty, so no subtotal is written.
                If tempGroupname <> row.g_name Then
                    If Not (tempGroupname = String.Empty) Then
                        s.Append("<tr align=""center""><td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")

                        s.Append("<td align=""right"">")
                        s.Append("<b>")
                        s.Append("Итого по группе:")
                        s.Append("</b>")
                        s.Append("</td>")

                        s.Append("<td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")

                        s.Append("<td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")

                        s.Append("<td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")

                        ' The subtotal row has nine cells, matching the item rows: number, label,
                        ' inventory number, year, quantity, value, balance quantity, balance value
                        ' and comment.
                        s.AppendFormat("<td><b>{0}</b></td>", CType(tSumByGroup(tempGroupname), Double))

                        s.Append("<td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")

                        s.AppendFormat("<td><b>{0}</b></td>", CType(tSum2ByGroup(tempGroupname), Double))

                        s.Append("<td>")
                        s.Append("&#xA0;")
                        s.Append("</td>")


                        s.Append("</tr>")
                    End If

                    tempGroupname = row.g_name
                    ' The Contains checks keep a group that reappears from being reset to zero and
                    ' avoid a duplicate-key error on Add.
                    If Not tSumByGroup.Contains(row.g_name) Then tSumByGroup.Add(row.g_name, CType(0.0, Double))
                    If Not tSum2ByGroup.Contains(row.g_name) Then tSum2ByGroup.Add(row.g_name, CType(0.0, Double))
                    If Not tCount.Contains(row.g_name) Then tCount.Add(row.g_name, CType(0.0, Double))
                    ' The header row spans nine columns so it covers the full width of the item
                    ' rows below it.
                    s.AppendFormat("<tr><td align=""center"" colspan=""9""><b>{0}</b></td></tr>", HttpUtility.HtmlEncode(row.g_name))
                End If

                ' Numbering runs across all groups and is not restarted for each group.
                ic += 1
                s.AppendFormat("<tr align=""center""><td>{0}</td>", ic)

                If row.IsnameNull Then
                    s.Append("<td align=""left"">&#xA0;</td>")
                Else
                    ' Items in these four real-estate groups get a description extended with
                    ' registration details taken from the row's JSON.
                    If row.g_name = "Здания" OrElse row.g_name = "Сооружения" OrElse row.g_name = "Изолированное помещение" OrElse row.g_name = "Земельный участок" Then

                        Dim st As String = row.name
                        If Not row.IsjsonNull Then
                            ' Each non-empty field is appended with its label, so a building named
                            ' Склад with a cadastral number and an area of 120 renders as "Склад,
                            ' кадастровый номер: …; площадь: 120 кв. м.".
                            Dim adres As ItemInfo.RealEstateInfo = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ItemInfo.RealEstateInfo)(row.json)
                            If Not adres.KadastrNumber = "" Then
                                st += ", кадастровый номер: " & adres.KadastrNumber.ToString
                            End If

                            If Not adres.Appointment = "" Then
                                st += "; назначение объекта: " & adres.Appointment
                            End If

                            ' A zero area is treated as unknown and omitted.
                            If adres.SquareObject <> 0.0 Then
                                st += "; площадь: " & adres.SquareObject.ToString & " кв. м."
                            End If

                            If Not adres.Address = "" Then
                                st += "; адрес: " & adres.Address
                            End If

                            If Not adres.VidRight = "" Then
                                st += "; вид права: " & adres.VidRight
                            End If

                            If Not adres.DateGosReg = "" Then
                                st += "; дата государственной регистрации: " & adres.DateGosReg
                            End If

                            If Not adres.NumberGosReg = "" Then
                                st += "; номер государственной регистрации: " & adres.NumberGosReg
                            End If

                            If Not adres.FoundationGosReg = "" Then
                                st += "; основание государственной регистрации: " & adres.FoundationGosReg
                            End If

                            If Not adres.RestrictionRight = "" Then
                                st += ";  ограничение права: " & adres.RestrictionRight
                            End If

                        End If

                        ' The whole composed text is HTML-encoded once, so values taken from the
                        ' JSON are escaped as well.
                        s.AppendFormat("<td align=""left"">{0}</td>", HttpUtility.HtmlEncode(st))
                    Else
                        s.AppendFormat("<td align=""left"">{0}</td>", HttpUtility.HtmlEncode(row.name))
                    End If

                End If

                s.AppendFormat("<td>{0}</td>", If(row.Isinventory_numberNull,
                                                  "&#xA0;",
                                                 HttpUtility.HtmlEncode(row.inventory_number)))

                s.AppendFormat("<td>{0}</td>", If(row.Ismade_yearNull,
                                                  "&#xA0;",
                                                  row.made_year.ToString))

                If row.IsquantityNull Then
                    s.Append("<td>&#xA0;</td>")
                Else
                    ' Quantity and unit are written side by side with no separator between them.
                    s.AppendFormat("<td>{0}{1}</td>", row.quantity, _
                                   If(row.IsvalutaNull, String.Empty, HttpUtility.HtmlEncode(row.valuta)))
                End If

                If row.Isprice_permanentNull Then
                    s.Append("<td>&#xA0;</td>")
                Else
                    ' The value uses default Double formatting and is added to both the group
                    ' subtotal and the grand total.
                    s.AppendFormat("<td>{0}</td>", row.price_permanent)

                    tSumByGroup(row.g_name) = CType(tSumByGroup(row.g_name), Double) + row.price_permanent
                    tSum(1) += row.price_permanent
                End If

                ' Only rows marked at_balance repeat quantity and value in the balance columns and
                ' feed tSum(2); the others show two dashes.
                If Not row.Isat_balanceNull AndAlso row.at_balance Then
                    If row.IsquantityNull Then
                        s.Append("<td>&#xA0;</td>")
                    Else
                        s.AppendFormat("<td>{0}{1}</td>", row.quantity, _
                                       If(row.IsvalutaNull, String.Empty, HttpUtility.HtmlEncode(row.valuta)))
                    End If

                    If row.Isprice_permanentNull Then
                        s.Append("<td>&#xA0;</td>")
                    Else
                        s.AppendFormat("<td>{0}</td>", row.price_permanent)

                        tSum2ByGroup(row.g_name) = CType(tSum2ByGroup(row.g_name), Double) + row.price_permanent

                        tSum(2) += row.price_permanent
                    End If
                Else
                    s.Append("<td align=""center"" valign=""center"">—</td>")
                    s.Append("<td align=""center"" valign=""center"">—</td>")
                End If


                ' A missing or whitespace-only comment is shown as a dash entity.
                s.AppendFormat("<td>{0}</td>",
                                If(row.IscommentNull OrElse row.comment.Trim.Length < 1,
                                   "&#0151;",
                                   HttpUtility.HtmlEncode(row.comment)))


                s.Append("</tr>")
            End If
        Next
        ' The last group's subtotal is written after the loop, because no later change of name
        ' triggers it.
        If Not (tempGroupname = String.Empty) Then
            s.Append("<tr align=""center""><td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td align=""right"">")
            s.Append("<b>")
            s.Append("Итого по группе:")
            s.Append("</b>")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td><b>" + CType(tSumByGroup(tempGroupname), Double).ToString & "</b></td>")
            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td><b>" + CType(tSum2ByGroup(tempGroupname), Double).ToString & "</b></td>")
            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")


            s.Append("</tr>")
        End If


        ' The grand-total row appears only when the summed values are positive; a list whose items
        ' all lack a price or have a value of zero gets no Итого row.
        If tSum(0) + tSum(1) + tSum(2) > 0 Then
            s.Append("<tr align=""center""><td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td align=""right"">")
            s.Append("<b>")
            s.Append("Итого:")
            s.Append("</b>")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td><b>" & tSum(1) & "</b></td>")
            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")

            s.Append("<td><b>" & tSum(2) & "</b></td>")
            s.Append("<td>")
            s.Append("&#xA0;")
            s.Append("</td>")


            s.Append("</tr>")
        End If

        Return s.ToString
    End Function
    ''' <summary>
    ''' Возвращает таблицу дебиторской задолженности для ЗПП для расчета меры
    ''' </summary>
    ''' <returns>XML для шаблона</returns>
    Protected Function GetDebitorTable(IsSRO As Boolean, IsFA As Boolean) As String
        ' A new controller is created over the shared connection on each call; it supplies both
        ' the procedure's personal property and the list of property groups.
        Dim personalPropertyCtrl As IPersonalPropertyController = New PersonalPropertyController(DB.g_Connection, Nothing)
        Dim personalProperty As IList(Of PersonalPropertyItem) = personalPropertyCtrl.GetPersonalPropertyList(ManProcID)
        Dim PersonalPropertyGroups As IList(Of PersonalPropertyGroup) = personalPropertyCtrl.GetPersonalPropertyGroups()
        ' The debt group is the first group flagged IsDebt; items from this group are appended
        ' after the debtor rows.
        Dim DebtGroup As PersonalPropertyGroup = PersonalPropertyGroups.FirstOrDefault(Function(g) g.IsDebt)
        Dim PersonalPropertyInfoList As IList(Of PersonalPropertyItem) = Nothing
        Dim totalDebtSum As Double = 0

        Dim now = TimeProvider.Now
        Dim s As New System.Text.StringBuilder

        Dim DDDS As DeptorsDebtDS
        Dim ThousandDivider As Integer = 1
        Dim ThousandStringFormat As String = "{0:#,0.00}"
        ' With IsFA, all debtors are read and amounts stay in units. Otherwise only debtors marked
        ' for the report are read, and sums are divided by 1000 with three decimals when the
        ' setting for this kind of procedure asks for thousands.
        If IsFA Then
            DDDS = DeptorDebtsBO.GetDeptors(ManProcID, False)
            ThousandDivider = 1
        Else
            DDDS = DeptorDebtsBO.GetFiltered(ManProcID, "in_report")
            If (Not DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Settings.Instance.AIsUnitThousand) OrElse (DBCommon.ProcedureForPhysical(ProcedureID) AndAlso Settings.Instance.AIsUnitThousandPhysical) Then
                ThousandDivider = 1000
                ThousandStringFormat = "{0:#,0.000}"
            End If
        End If

        ' totalsumm holds raw amounts in units, not divided by ThousandDivider; rows with a null
        ' Summ add nothing.
        Dim totalsumm As Double = 0

        For Each r In DDDS.DeptorsDebt
            If Not r.IsSummNull Then
                totalsumm += r.Summ
            End If
        Next

        ' The first pass only finds how many decimals the percentage column needs: the highest
        ' value GetDigitCount returns for any row, but never fewer than 3.
        Dim i As Long = 0
        Dim tsr As Double = 0
        Dim digitcount As Integer = 3
        Try
            For Each drr In DDDS.DeptorsDebt
                tsr = If(drr.IsSummNull, 0.0, drr.Summ) / ThousandDivider
                ' ThousandDivider cancels out here, because the sum was already divided by it. For
                ' example, with Summ 250, total 1000 and divider 1000: tsr is 0.25, and 0.25 /
                ' 1000 * 100 * 1000 gives 25%. Double.Epsilon only keeps a zero total from
                ' dividing by zero.
                Dim tsrPersentage = CType(tsr / (totalsumm + Double.Epsilon) * 100 * ThousandDivider, Decimal)
                Dim DigitCountTemp As Integer = GetDigitCount(tsrPersentage)
                If DigitCountTemp > digitcount Then
                    digitcount = DigitCountTemp
                End If
            Next
        Catch ex As Exception
            ' On failure, digitcount keeps the largest value reached so far, and the table is
            ' still built.
            log.ErrorFormat("Ошибка при вычислении количества знаков после запятой: {0}", ex)
        End Try

        Try
            ' One row per debtor: number, name with INN, sum, share, received amount and details.
            ' Because the try wraps the whole loop, one bad row stops the remaining debtors, and a
            ' partly written row stays in the output.
            For Each dr In DDDS.DeptorsDebt
                Dim tSumm As Double
                Dim sum_repaid_debtor As Double = 0.0
                Dim ExactSumm As Double = 0.0
                Dim SoldSumm As Double = 0.0
                Dim Summ As Double = 0.0
                Dim cntStr As String
                Dim digit As Decimal = 0.0
                Dim debtInfo As Global.GARTARO.Domain.DebtorDebt.DebtSaleData

                s.Append("<tr>")
                s.Append("<td  align=""left"">")
                s.Append(i + 1)
                s.Append("</td>")

                cntStr = dr.DebitorName

                If Not dr.IsinnNull Then
                    cntStr = String.Concat(cntStr, ", ИНН: ", dr.inn)
                End If

                s.Append("<td  align=""left"">")
                s.Append(XmlUtils.EscapeTags(cntStr))
                s.Append("</td>")

                tSumm = If(dr.IsSummNull, 0.0, dr.Summ) / ThousandDivider
                s.Append("<td  align=""right"">")
                s.Append(String.Format(ThousandStringFormat, tSumm))
                s.Append("</td>")

                digit = 0
                ' A zero sum gives 0% directly.
                If tSumm = 0 Then
                    digit = 0
                Else
                    digit = CType(tSumm / (totalsumm + Double.Epsilon) * 100 * ThousandDivider, Decimal)
                End If

                ' The share is rounded to digitcount decimals, and the format then drops trailing
                ' zeros.
                s.AppendFormat("<td align=""right"">{0:0.#########}%</td>", Math.Round(digit, digitcount))

                If Not dr.Issum_repaid_debtorNull Then sum_repaid_debtor = dr.sum_repaid_debtor
                If Not dr.IsExactSummNull Then ExactSumm = dr.ExactSumm
                ' The received amount is repaid plus exact plus the sold sum, the last counted
                ' only when the debt_sale JSON marks the debt as sold. For example, 500 + 300 +
                ' 200 with divider 1000 prints 1.000.
                If Not dr.Isdebt_saleNull Then
                    debtInfo = (New System.Web.Script.Serialization.JavaScriptSerializer).Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtSaleData)(dr.debt_sale)
                    If debtInfo.IsSold Then
                        If Not String.IsNullOrEmpty(debtInfo.SoldSum) Then
                            SoldSumm += Convert.ToDouble(debtInfo.SoldSum)
                        End If
                    End If
                End If
                Summ = (sum_repaid_debtor + ExactSumm + SoldSumm) / ThousandDivider
                ' totalDebtSum accumulates amounts that are already divided, which is why the
                ' totals row prints it without dividing again.
                totalDebtSum += Summ
                s.AppendFormat("<td align=""right"">{0}</td>", String.Format(ThousandStringFormat, Summ))

                s.AppendFormat("<td>{0}</td>", GetInfoForDebtorDebt(dr, Not ThousandDivider = 1))
                s.Append("</tr>")
                ' i continues into the personal-property rows below, so numbering is continuous
                ' across both sources.
                i += 1
            Next
        Catch ex As Exception
            log.ErrorFormat("Ошибка при обработке данных о дебиторской задолженности: {0}", ex)
        End Try

        Dim jss As New System.Web.Script.Serialization.JavaScriptSerializer()

        ' Debt-group items flagged object_not_sale are handled in two passes. The first adds their
        ' cost to totalsumm and, when the status is 1 or 3, their sale value to totalDebtSum, so
        ' that the totals row and the property rows see the combined total. The debtor rows above
        ' were computed against the debtor-only total.
        If personalProperty.Count > 0 Then
            PersonalPropertyInfoList = personalProperty.Where(Function(r) r.GroupId = DebtGroup.GroupId).ToList()
            For Each item As PersonalPropertyItem In PersonalPropertyInfoList
                Dim infoDic As IDictionary(Of String, Object) = jss.Deserialize(Of IDictionary(Of String, Object))(item.ItemInfo)

                If CType(infoDic("object_not_sale"), Boolean) = True Then
                    If Not infoDic("cost") = String.Empty Then
                        ' cost is added undivided because totalsumm is kept in units, while the
                        ' sale value is divided to match the units of totalDebtSum.
                        totalsumm += infoDic("cost")
                    End If
                    If (infoDic("accounts_receivable_status") = 1 Or infoDic("accounts_receivable_status") = 3) AndAlso Not infoDic("object_sale_value") = String.Empty Then
                        totalDebtSum += CDbl(infoDic("object_sale_value")) / ThousandDivider
                    End If
                End If
            Next
            For Each row In PersonalPropertyInfoList
                ' Each item has its own try, so a malformed item is logged and skipped while the
                ' others are still written.
                Try
                    Dim infoDic As IDictionary(Of String, Object) = jss.Deserialize(Of IDictionary(Of String, Object))(row.ItemInfo)
                    If CType(infoDic("object_not_sale"), Boolean) = True Then
                        s.AppendFormat("<tr><td align=""left"">{0}</td>", i + 1)
                        s.AppendFormat("<td align=""left"">{0}</td>", HttpUtility.HtmlEncode(Convert.ToString(infoDic("name"))))
                        Dim tSum As Double = 0.0
                        If Not infoDic("cost") = String.Empty Then
                            tSum = infoDic("cost")
                        End If

                        s.AppendFormat("<td align=""right"">{0}</td>", String.Format(ThousandStringFormat, tSum / ThousandDivider))

                        Dim digitResult As Decimal = (tSum / (totalsumm + Double.Epsilon)) * 100 * ThousandDivider
                        s.AppendFormat("<td align=""right"">{0}%</td>", Math.Round(digitResult, digitcount))

                        Dim xSumm As Double = 0.0
                        ' The received value is shown only for items with status 1 or 3 and a
                        ' non-empty sale value; otherwise it is zero.
                        If Not infoDic("object_sale_value") = String.Empty AndAlso _
                            (infoDic("accounts_receivable_status") = 1 OrElse infoDic("accounts_receivable_status") = 3) Then
                            xSumm = infoDic("object_sale_value")
                        End If
                        s.AppendFormat("<td align=""right"">{0}</td>", String.Format(ThousandStringFormat, xSumm / ThousandDivider))
                        ' The description is shown only when the item asks for it; otherwise the
                        ' cell is left empty.
                        If CBool(infoDic("show_description")) Then
                            s.AppendFormat("<td align=""left"">{0}</td>", HttpUtility.HtmlEncode(Convert.ToString(infoDic("description"))))
                        Else
                            s.AppendFormat("<td align=""right""></td>")
                        End If
                        s.Append("</tr>")
                        i += 1
                    End If
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при обработке данных о движимом имуществе: {0}", ex)
                End Try
            Next
        End If
        Try
            ' When nothing was summed, a placeholder row of six dashes precedes the totals.
            If totalsumm = 0 Then
                If IsSRO Then
                    s.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
                Else
                    s.Append("<tr align=""center""><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td><td>-</td></tr>")
                End If
            End If
            ' The totals row divides totalsumm for display and shows 100% whenever any amount
            ' exists, or 0% when there is none.
            s.Append("<tr><td colspan=""2""><b>Итого:</b></td>")
            s.AppendFormat("<td align=""right"">{0}</td>", String.Format(ThousandStringFormat, totalsumm / ThousandDivider))
            If totalsumm = 0 Then

                s.Append("<td align=""right"">0%</td>")
            Else
                s.Append("<td align=""right"">100%</td>")
            End If

            s.AppendFormat("<td align=""right"">{0}</td><td>&#xA0;</td></tr>", String.Format(ThousandStringFormat, totalDebtSum))
        Catch ex As Exception
        End Try
        Return s.ToString
    End Function

    Protected Function GetTeamTable(isSro As Boolean, mpTeamDS As ManagerProcedureTeamDS, Optional thousand As Boolean = True, Optional isReportOndate As Boolean = False) As String
        Dim s As New System.Text.StringBuilder

        ' Each team member produces a main row, one row per additional contract and an optional
        ' termination row. An empty dataset yields a single dash row with five cells, or six for
        ' SRO.
        If mpTeamDS.ManagerProcedureTeam.Count > 0 Then

            For Each row In mpTeamDS.ManagerProcedureTeam
                ' The number of rows is 1 for the main contract, plus one per additional contract,
                ' plus one if the contract was terminated. For example, two additional contracts
                ' on a terminated contract give rowspan='4'.
                Dim additionalContracts As Integer = 1
                Dim additionalContractList As New List(Of AdditionalContractInfo)
                If Not row.Isadditional_contractNull Then
                    ' A JSON value that deserializes to Nothing leaves the list as Nothing, so
                    ' both the row count and the loop below skip it; a null column keeps the empty
                    ' list.
                    additionalContractList = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(row.additional_contract)
                    If additionalContractList IsNot Nothing Then
                        additionalContracts = additionalContractList.Count + 1
                    End If
                End If
                If row.is_terminated Then additionalContracts += 1
                Dim rowspan As String
                ' With a single row no rowspan attribute is written at all.
                rowspan = CType(IIf(additionalContracts = 1, "", " rowspan='" + additionalContracts.ToString + "'"), String)
                Dim style As String = String.Empty
                ' A missing document date is highlighted in red, but only in reports on a date.
                If row.Isdoc_dateNull Then
                    If isReportOndate Then
                        style = " style=" & """color:red"""
                    End If
                End If
                s.Append("<tr>")
                ' Cells that carry the rowspan span the member's extra rows, so each of those rows
                ' only supplies the contract cell and the amount cell.
                s.AppendFormat("<td{0}{1}>", rowspan, style).Append(HttpUtility.HtmlEncode(row.description)).Append("</td>")
                If isSro Then
                    s.AppendFormat("<td{0}{1}>", rowspan, style).Append(HttpUtility.HtmlEncode(row.accreditation)).Append("</td>")
                End If
                s.AppendFormat("<td{0}{1}>", rowspan, style).Append(HttpUtility.HtmlEncode(StringUtils.FullName(row.firstname, row.middlename, row.lastname))).Append("</td>")
                ' The contract text and the amount are inserted as returned by the business
                ' object, not HTML-encoded here.
                Dim contractWithAdditionContractLine = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(row)
                s.AppendFormat("<td{0}>", style).Append(contractWithAdditionContractLine).Append("</td>")
                Dim contractAmount = ManagerProcedureTeamBO.SafeGetContractAmount(row)
                s.AppendFormat("<td align=""center""{0}>", style).Append(contractAmount).Append("</td>")
                s.AppendFormat("<td{0}{1}>", rowspan, style).Append(HttpUtility.HtmlEncode(ManagerProcedureTeamBO.SafeGetPaymentSource(row)))
                s.Append("</td>")
                s.Append("</tr>")

                If additionalContractList IsNot Nothing Then
                    For Each info As AdditionalContractInfo In additionalContractList
                        s.Append("<tr>")
                        s.Append("<td>")
                        ' The contract number is encoded, and the date and remuneration text are
                        ' appended after it.
                        Dim str As String = "№ " & HttpUtility.HtmlEncode(info.NumberContract)
                        str = str & " от "
                        str = str & info.DateContract
                        str = str & GetAdditionalContractInfoRemuneration(info, row)
                        s.Append(str)
                        s.Append("</td>")
                        s.Append("<td align=""center"">").Append(ManagerProcedureTeamBO.SafeGetAdditionalContractAmount(info.Amount, info.PaymentType, info.Regularity)).Append("</td>")
                        s.Append("</tr>")
                    Next
                End If

                ' The termination row spans the contract and amount columns, using the extra row
                ' counted for is_terminated.
                Dim infoOnTermination As String = ManagerProcedureTeamBO.GetInfoOnTerminationOfContract(row)
                If Not String.IsNullOrEmpty(infoOnTermination) Then
                    s.Append("<tr>")
                    s.Append("<td colspan='2'>")
                    s.Append(infoOnTermination)
                    s.Append("</td>")
                    s.Append("</tr>")
                End If

            Next
        Else
            ' The number of dash cells matches the column count of the filled table: five, plus
            ' one for the accreditation column in SRO reports.
            s.Append("<tr align=""center"">")
            s.Append("<td>-</td>")
            If isSro Then s.Append("<td>-</td>")
            s.Append("<td>-</td>")
            s.Append("<td>-</td>")
            s.Append("<td>-</td>")
            s.Append("<td>-</td>")
            s.Append("</tr>")
        End If

        Return s.ToString
    End Function

#End Region

#End Region

End Class
