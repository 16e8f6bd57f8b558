/*
 * Builds HTML table fragments for reports and returns each as a string for a caller to place
 * inside a surrounding table. BuildSummaryReport walks payment rows selected through a category
 * lookup and opens a group whenever the group field changes. It keeps per-group and grand totals
 * of two amount columns. BuildPropertyReport lists debtor rows and then used property items,
 * giving each a percentage share of one combined total; SumPropertyPrices supplies the property
 * part of that total before any row is written. BuildContractReport writes a block of rows per
 * team record, using row spans so additional agreements sit beside the main record.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;

using GARTARO.Domain.DebtorDebt;
using OBVEVO.Domain.ItemInfo;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.Procedures;

using AmaCore;
using App.Data4;
using App.Formats2;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using PersonalPropertyReports;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// Produces table bodies grouped by the string in M. Each change of M closes the previous
        /// group with its two totals and opens a header row for the new one, so rows must arrive
        /// ordered by M for each group to appear once. Amounts in e are summed twice: per group in
        /// hashtable2 and hashtable3, keyed by M, and across the report in array. The first of each
        /// pair is fed from the primary column and the second from the optional repeated column.
        /// </summary>
        protected string BuildSummaryReport()
        {
            List<Guid> selectedIds;

            var strBuilder = new StringBuilder();
            // Running row number across all groups; checked arithmetic throws on overflow instead
            // of wrapping.
            int num = 0;
            double[] array = new double[3];
            // Name of the group currently open; empty means no group has been opened yet.
            string text = string.Empty;
            Hashtable hashtable = new Hashtable();
            Hashtable hashtable2 = new Hashtable();
            Hashtable hashtable3 = new Hashtable();
            Guid categoryId = CommonHelpers.GuidFromLong(16L);
            // Collects the F values of balance rows loaded for this.abjx and categoryId, then adds
            // categoryId itself, so rows whose F is the category id pass the filter as well as
            // rows whose F came from the lookup.
            selectedIds = BalanceRepository.LoadByReference(this.abjx, categoryId).A.Select(row => row.F).ToList();
            selectedIds.Add(categoryId);
            foreach (DebtAccount.ItemListRow item in Payments().A.Where(row => selectedIds.Contains(row.F)))
            {
                // Only rows where Bd() is false and O is true are written; the non-short-circuit &
                // evaluates both operands for every row.
                if (!item.Bd() & item.O)
                {
                    // CompareString with TextCompare false compares binary, and Visual Basic
                    // treats a null string as empty there, so a first row whose M is null or empty
                    // matches the initial text and gets no header row of its own.
                    if (!(Operators.CompareString(text, item.M, TextCompare: false) == 0))
                    {
                        // Closes the previous group only if one was opened, writing its totals
                        // from hashtable2 and hashtable3 before text moves on to the new name.
                        if (Operators.CompareString(text, string.Empty, TextCompare: false) != 0)
                        {
                            strBuilder.Append("        </tbody>");
                            strBuilder.Append("        <tfoot>");
                            strBuilder.Append("            <tr>");
                            strBuilder.AppendFormat("<th colspan='7' align='left'>Итого по {0}:</th>", Conversions.ToDouble(hashtable2[text]));
                            strBuilder.Append("            </tr>");
                            strBuilder.AppendFormat("<th colspan='7' align='left'>Итого по {0}:</th>", Conversions.ToDouble(hashtable3[text]));
                            strBuilder.Append("            </tr>");
                            strBuilder.Append("        </tfoot>");
                            strBuilder.Append("    </tbody>");
                            strBuilder.Append("</table>");
                        }
                        text = item.M;
                        // Totals are created at zero only the first time a group name is seen; if
                        // the same M returns after another group, its header is written again but
                        // its totals keep accumulating from where they stopped.
                        if (!hashtable.Contains(item.M))
                        {
                            hashtable.Add(item.M, 0.0);
                        }
                        if (!hashtable2.Contains(item.M))
                        {
                            hashtable2.Add(item.M, 0.0);
                        }
                        if (!hashtable3.Contains(item.M))
                        {
                            hashtable3.Add(item.M, 0.0);
                        }
                        // The group name in the header row is HTML-encoded, as are the free text
                        // values below, while numeric fields are written as they are.
                        strBuilder.AppendFormat("<tbody><tr><th colspan='7' align='left'>{0}</th></tr>", HttpUtility.HtmlEncode(item.M));
                    }
                    num = checked(num + 1);
                    // The number column goes 1, 2, 3 across groups and is not reset when a new
                    // group opens.
                    strBuilder.AppendFormat("<tr><td align='center'>{0}</td>", num);
                    // af() takes precedence over the category check, so such rows get the fixed
                    // label even when M is one of the four names below.
                    if (item.af())
                    {
                        strBuilder.Append("Земельный участок");
                    }
                    else if (Operators.CompareString(item.M, "Оборудование", TextCompare: false) == 0 || Operators.CompareString(item.M, "Транспорт", TextCompare: false) == 0 || Operators.CompareString(item.M, "Основные средства", TextCompare: false) == 0 || Operators.CompareString(item.M, "Коммерческое предприятие", TextCompare: false) == 0)
                    {
                        // For the four named categories the cell holds description C. Unless Bn()
                        // is true, the JSON in T is read as RealEstateInfo and each non-empty
                        // field is appended after a line break with its label. For example, a
                        // record with only KadastrNumber and Address set yields C, then a КН: line
                        // and an Адрес: line. SquareObject is added only when non-zero and, being
                        // a number, is written unencoded.
                        string s = HttpUtility.HtmlEncode(item.C);
                        if (!item.Bn())
                        {
                            RealEstateInfo realEstateInfo = JsonConvert.DeserializeObject<RealEstateInfo>(item.T);
                            if (Operators.CompareString(realEstateInfo.KadastrNumber, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>КН:" + HttpUtility.HtmlEncode(realEstateInfo.KadastrNumber);
                            }
                            if (Operators.CompareString(realEstateInfo.Appointment, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Назначение:" + HttpUtility.HtmlEncode(realEstateInfo.Appointment);
                            }
                            if (realEstateInfo.SquareObject != 0.0)
                            {
                                s = s + "<br/>Площадь:" + realEstateInfo.SquareObject + " кв.м;";
                            }
                            if (Operators.CompareString(realEstateInfo.Address, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Адрес:" + HttpUtility.HtmlEncode(realEstateInfo.Address);
                            }
                            if (Operators.CompareString(realEstateInfo.VidRight, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Вид:" + HttpUtility.HtmlEncode(realEstateInfo.VidRight);
                            }
                            if (Operators.CompareString(realEstateInfo.DateGosReg, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Дата регистрации:" + HttpUtility.HtmlEncode(realEstateInfo.DateGosReg);
                            }
                            if (Operators.CompareString(realEstateInfo.NumberGosReg, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Номер регистрации:" + HttpUtility.HtmlEncode(realEstateInfo.NumberGosReg);
                            }
                            if (Operators.CompareString(realEstateInfo.FoundationGosReg, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Основание регистрации:" + HttpUtility.HtmlEncode(realEstateInfo.FoundationGosReg);
                            }
                            if (Operators.CompareString(realEstateInfo.RestrictionRight, string.Empty, TextCompare: false) != 0)
                            {
                                s = s + "<br/>Ограничения (обременения):" + HttpUtility.HtmlEncode(realEstateInfo.RestrictionRight);
                            }
                        }
                        // The fragment is closed with </td> whether or not details were added.
                        strBuilder.AppendFormat("{0}</td>", s);
                    }
                    else
                    {
                        strBuilder.AppendFormat("{0}</td>", HttpUtility.HtmlEncode(item.C));
                    }
                    // Each of these two columns shows Н/Д instead of the value when its flag
                    // method returns true.
                    strBuilder.AppendFormat("<td align='center' class='noprint'>{0}</td>", item.ag() ? "Н/Д" : item.c);
                    strBuilder.AppendFormat("<td align='center' class='noprint'>{0}</td>", item.ah() ? "Н/Д" : item.D.ToString());
                    // ai() and ak() mark disputed values: the cell shows Разногласия, and for ak()
                    // the amount e is left out of every total.
                    if (item.ai())
                    {
                        strBuilder.Append("<td align='center' class='noprint'>Разногласия</td>");
                    }
                    else
                    {
                        // Amount d is followed directly by k unless aw() is true, in which case d
                        // stands alone.
                        strBuilder.AppendFormat("<td align='center' class='noprint'>{0}{1}</td>", item.d, item.aw() ? string.Empty : item.k);
                    }
                    if (item.ak())
                    {
                        strBuilder.Append("<td class='noprint' align='center'>Разногласия</td>");
                    }
                    else
                    {
                        strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", item.e);
                        hashtable2[item.M] = Conversions.ToDouble(hashtable2[item.M]) + item.e;
                        array[1] += item.e;
                    }
                    // The repeated pair of columns is filled only when Be() is false and o is
                    // true; otherwise two Н/Д cells keep the column count unchanged. The same d, k
                    // and e are written again, and e goes into hashtable3 and array[2], so a row
                    // shown in both places adds e to both totals.
                    if (!item.Be() && item.o)
                    {
                        if (item.ai())
                        {
                            strBuilder.Append("<td align='center' class='noprint'>Разногласия</td>");
                        }
                        else
                        {
                            strBuilder.AppendFormat("<td align='center' class='noprint'>{0}{1}</td>", item.d, item.aw() ? string.Empty : item.k);
                        }
                        if (item.ak())
                        {
                            strBuilder.Append("<td class='noprint' align='center'>Разногласия</td>");
                        }
                        else
                        {
                            strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", item.e);
                            hashtable3[item.M] = Conversions.ToDouble(hashtable3[item.M]) + item.e;
                            array[2] += item.e;
                        }
                    }
                    else
                    {
                        strBuilder.Append("<td class='noprint' align='center'>Н/Д</td>");
                        strBuilder.Append("<td class='noprint' align='center'>Н/Д</td>");
                    }
                    // The last cell is Нет when aq() is true or h is blank after trimming;
                    // otherwise it holds the encoded h.
                    strBuilder.AppendFormat("<td align='center' class='noprint'>{0}</td>", item.aq() || item.h.Trim().Length < 1 ? "Нет" : HttpUtility.HtmlEncode(item.h));
                    strBuilder.Append("</tr>");
                }
            }
            // After the loop, the last open group is closed with its totals, guarded by ae on the
            // table returned by a second Payments() call; text still holds the name of the last
            // group written.
            if (Payments().A.ae > 0)
            {
                strBuilder.Append("        </tbody>");
                strBuilder.Append("        <tfoot>");
                strBuilder.Append("            <tr>");
                strBuilder.Append("<th colspan='7' align='left'>Итого по " + Conversions.ToDouble(hashtable2[text]) + ":</th>");
                strBuilder.Append("            </tr>");
                strBuilder.Append("<th colspan='7' align='left'>Итого по " + Conversions.ToDouble(hashtable3[text]) + ":</th>");
                strBuilder.Append("            </tr>");
                strBuilder.Append("        </tfoot>");
                strBuilder.Append("    </tbody>");
                strBuilder.Append("</table>");
            }
            // Grand totals from array are appended only when their sum is positive, so a report
            // whose amounts are all disputed, zero or filtered out ends without them.
            if (array[0] + array[1] + array[2] > 0.0)
            {
                strBuilder.Append("        </tbody>");
                strBuilder.Append("        <tfoot class='table-footer'>");
                strBuilder.Append("            <tr>");
                strBuilder.Append("<th colspan='7' align='left'>Итого по " + Conversions.ToString(array[1]) + ":</th>");
                strBuilder.Append("            </tr>");
                strBuilder.Append("<th colspan='7' align='left'>Итого по " + Conversions.ToString(array[2]) + ":</th>");
                strBuilder.Append("            </tr>");
                strBuilder.Append("        </tfoot>");
                strBuilder.Append("    </tbody>");
                strBuilder.Append("</table>");
            }
            return strBuilder.ToString();
        }
        /// <summary>
        /// Writes the rows of a valuation table: debtor rows of ctx first, then property items that
        /// pass the group check and have PropertyVUse set, numbered in one sequence by num4. Each
        /// row shows its amount divided by num2 and its percentage of the combined debtor and
        /// property total, so a scaled table shows smaller amounts but the same percentages.
        /// extendedColumns only widens the footer label cell. allRecords chooses between the
        /// unfiltered fetch and the filtered one.
        /// </summary>
        protected string BuildPropertyReport(bool extendedColumns, bool allRecords)
        {
            // The service is created on the shared connection with an empty Guid and read through
            // the ReportDataReader cast; its items are loaded for this.abjx.
            PersonalPropertyService propertyService = new PersonalPropertyService(DbConnectionManager.Connection, default(Guid));
            IList<PersonalPropertyItem> personalPropertyItems = ((ReportDataReader)propertyService).A(this.abjx);
            // FirstOrDefault leaves propertyGroup null when no group matches the looked-up
            // DataGroup; the sum and the property filter then both receive null.
            PersonalPropertyGroup propertyGroup = ((ReportDataReader)propertyService).A().FirstOrDefault(group => group.DataGroup == DbConnectionManager.Connection.A(29L, dr.sq.L));
            IList<PersonalPropertyItem> list = null;
            // num is the footer's sold total, already divided by num2 as each part is added.
            double num = 0.0;

            abjr.GetTimestamp();
            StringBuilder strBuilder = new StringBuilder();
            // num2 is the divisor for every amount shown, and text is the format string they are
            // written with; both keep these first values unless the filtered branch switches them.
            int num2 = 1;
            string text = StringTable.CachedString973();
            DebtorsDataSet ctx;

            if (allRecords)
            {
                ctx = OrderDataAccess.FetchByIdWithFlag(this.abjx, false);
                num2 = 1;
            }
            else
            {
                ctx = OrderDataAccess.FetchByIdFiltered(this.abjx, StringTable.bHX());
                // Scaling by 1000 applies when the record is not joint ownership and
                // UseAntialiasing is on, or is joint ownership and UseHighContrast is on; any
                // other combination keeps num2 at 1.
                if ((!RecordHelper.IsJointOwnershipInDb(this.GetPrimaryGuid()) && AppConfig.k().UseAntialiasing) || (RecordHelper.IsJointOwnershipInDb(this.GetPrimaryGuid()) && AppConfig.k().UseHighContrast))
                {
                    num2 = 1000;
                    text = StringTable.CachedString974();
                }
            }
            // Total balance over all debtor rows, skipping null balances; together with the
            // property prices it is the denominator for every share below.
            double num3 = 0.0;
            foreach (DebtorsDataSet.DebtorsRow item in ctx.Debtors)
            {
                if (!item.IsBalanceNull())
                {
                    num3 += item.Balance;
                }
            }
            // num17 is the denominator for every debtor share; once the property loop has added
            // prices to num3, the two hold the same sum.
            double num17 = num3 + SumPropertyPrices(personalPropertyItems, propertyGroup);
            long num4 = 0L;
            double num5 = 0.0;
            // num6 is the number of decimals for every percentage cell. It starts at 3 and rises
            // to the largest CountFractionDigits result among the debtor shares, so one
            // fine-grained share widens the whole column; property shares do not take part.
            int num6 = 3;
            try
            {
                foreach (DebtorsDataSet.DebtorsRow item2 in ctx.Debtors)
                {
                    // Dividing by num2 here and multiplying by it in the share cancels out: with
                    // balance 250, num2 1000 and num17 1000, num5 is 0.25 and num7 is 0.25 / 1000
                    // * 100 * 1000 = 25. A non-zero balance over a zero total gives a value too
                    // large for decimal, which throws into the catch below.
                    num5 = item2.Balance / (double)num2;
                    decimal num7 = new decimal(num5 / (num17 + double.Epsilon) * 100.0 * (double)num2);
                    int num8 = CountFractionDigits(num7);
                    if (num8 > num6)
                    {
                        num6 = num8;
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure is logged and leaves num6 at the value reached before it, so rows are
                // still written with that precision.
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                abjk.ErrorFormat("Ошибка при расчете округления у оценщика", ex2);
                ProjectData.ClearProjectError();
            }
            try
            {
                using (IEnumerator<DebtorsDataSet.DebtorsRow> enumerator2 = ctx.Debtors.GetEnumerator())
                {
                    while (enumerator2.MoveNext())
                    {
                        DebtorsDataSet.DebtorsRow current2 = enumerator2.Current;
                        double num9 = 0.0;
                        double num10 = 0.0;
                        double num11 = 0.0;
                        double num12 = 0.0;
                        strBuilder.Append("<tr>");
                        strBuilder.Append("        <td align=\"center\">");
                        // The displayed number is num4 + 1; num4 itself advances only at the end
                        // of a completed row.
                        strBuilder.Append(checked(num4 + 1));
                        strBuilder.Append("</td>");
                        // Code and, when present, the labelled Notes are escaped together by
                        // XmlHelper.EscapeText.
                        string s = current2.Code;
                        if (!current2.IsNotesNull())
                        {
                            s = s + "<br/>Обременения: " + current2.Notes;
                        }
                        strBuilder.Append("        <td align=\"center\">");
                        strBuilder.Append(XmlHelper.EscapeText(s));
                        strBuilder.Append("</td>");
                        num5 = (double)current2.Balance / (double)num2;
                        strBuilder.Append("        <td align=\"center\">");
                        strBuilder.Append(string.Format(text, num5));
                        strBuilder.Append("</td>");
                        decimal num13 = default(decimal);
                        // A zero amount gives a share of exactly 0 without the division.
                        if (num5 == 0.0)
                        {
                            num13 = default(decimal);
                        }
                        else
                        {
                            num13 = new decimal(num5 / (num17 + double.Epsilon) * 100.0 * (double)num2);
                        }
                        // The doubled braces are escapes, so the class attribute receives the
                        // literal text no_normal_proc_{0} and only the rounded share fills the
                        // placeholder. Math.Round on a decimal rounds midpoints to even by
                        // default.
                        strBuilder.AppendFormat("<td align='center' class='no_normal_proc_{{0}}'>{0}</td>", Math.Round(num13, num6));
                        if (!current2.IsCeilingNull())
                        {
                            num10 = current2.Ceiling;
                        }
                        if (!current2.IsInterestNull())
                        {
                            num9 = (double)current2.Interest;
                        }

                        if (!current2.IsCategoryNull())
                        {
                            JavaScriptSerializer jav = new JavaScriptSerializer();
                            DebtSaleData saleData = jav.Deserialize<DebtSaleData>(current2.Category);

                            if (saleData != null && saleData.IsSold && !string.IsNullOrEmpty(saleData.SoldSum))
                            {
                                num11 += Convert.ToDouble(saleData.SoldSum);
                            }
                        }

                        // The sold column is ceiling plus interest plus sold sum, each 0 when its
                        // field is null, then divided by num2. Ceiling 500, interest 20 and sold
                        // 80 with num2 1000 give 0.6.
                        num12 = (num10 + num9 + num11) / (double)num2;
                        // num accumulates scaled values from debtor rows and scaled SalePrice
                        // values from the property loop, so the footer uses one scale.
                        num += num12;
                        strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", string.Format(text, num12));
                        // The second argument tells BuildDebtorSummary whether amounts are being
                        // scaled.
                        strBuilder.AppendFormat("<td align='center' class='noprint'>{0}</td>", BuildDebtorSummary(current2, num2 != 1));
                        strBuilder.Append("</tr>");
                        num4 = checked(num4 + 1);
                    }
                }
            }
            catch (Exception ex3)
            {
                // A failure ends the debtor rows where it happened and is logged; property rows
                // and the footer are still appended after the rows already written.
                ProjectData.SetProjectError(ex3);
                Exception ex4 = ex3;
                abjk.ErrorFormat("Ошибка при генерации предмета оценки у оценщика", ex4);
                ProjectData.ClearProjectError();
            }
            JavaScriptSerializer objJSPersonalPropertyItem = new JavaScriptSerializer();
            IEnumerator<PersonalPropertyItem> enumerator3 = null;
            // Property items are read in two passes over the same filtered list. The first pass
            // finishes the totals num3 and num; the second writes rows whose shares need the
            // finished num3.
            if (personalPropertyItems.Count > 0)
            {
                // This is the same group check as in SumPropertyPrices, so the prices added to
                // num3 match those already in num17.
                list = personalPropertyItems.Where(item => gartaro.inst.seed.ejw.erw.D(propertyGroup, item.A(), out _)).ToList();
                try
                {
                    enumerator3 = list.GetEnumerator();
                    while (enumerator3.MoveNext())
                    {
                        PersonalPropertyItem current3 = enumerator3.Current;
                        IDictionary<string, object> dictionary = objJSPersonalPropertyItem.Deserialize<IDictionary<string, object>>(current3.ItemInfo);
                        // Items whose PropertyVUse is false add nothing to the totals and get no
                        // row.
                        if (Conversions.ToBoolean(dictionary["PropertyVUse"]))
                        {
                            if (Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(dictionary["Price"], string.Empty, TextCompare: false))))
                            {
                                // Adding property prices here means the property shares and the
                                // footer total are taken against debtors plus property, the same
                                // total num17 that the debtor rows used.
                                num3 = Conversions.ToDouble(Operators.AddObject(num3, dictionary["Price"]));
                            }
                            // The sale price counts toward num only when WaySale is 1 or 3 and
                            // SalePrice is not empty.
                            if (Conversions.ToBoolean(Operators.OrObject(Operators.CompareObjectEqual(dictionary["WaySale"], 1, TextCompare: false), Operators.CompareObjectEqual(dictionary["WaySale"], 3, TextCompare: false))) && Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(dictionary["SalePrice"], string.Empty, TextCompare: false))))
                            {
                                num += Conversions.ToDouble(dictionary["SalePrice"]) / (double)num2;
                            }
                        }
                    }
                }
                finally
                {
                    if (enumerator3 != null)
                    {
                        enumerator3.Dispose();
                    }
                }
                try
                {
                    // The second pass reuses the enumerator variable. Its outer catch drops any
                    // exception without logging, so a failing item stops the remaining property
                    // rows but not the footer.
                    enumerator3 = list.GetEnumerator();
                    try
                    {
                        while (enumerator3.MoveNext())
                        {
                            PersonalPropertyItem current4 = enumerator3.Current;
                            IDictionary<string, object> dictionary2 = objJSPersonalPropertyItem.Deserialize<IDictionary<string, object>>(current4.ItemInfo);
                            if (Conversions.ToBoolean(dictionary2["PropertyVUse"]))
                            {
                                // Numbering continues from the last debtor row because num4 was
                                // not reset.
                                strBuilder.AppendFormat("<tbody><tr><td align='center'>{0}</td>", checked(num4 + 1));
                                strBuilder.AppendFormat("<td align='center'>{0}</td>", HttpUtility.HtmlEncode(Conversions.ToString(dictionary2["PropertyName"])));
                                double num14 = 0.0;
                                if (Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(dictionary2["Price"], string.Empty, TextCompare: false))))
                                {
                                    num14 = Conversions.ToDouble(dictionary2["Price"]);
                                }
                                // Price is shown divided by num2, and its share is taken against
                                // num3, which now includes every property price. With num2 1 and
                                // num3 2000, a price of 500 shows 500 and a share of 25.
                                strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", string.Format(text, num14 / (double)num2));
                                decimal num15 = new decimal(num14 / (num3 + double.Epsilon) * 100.0 * (double)num2);
                                strBuilder.AppendFormat("<td align='center' class='no_normal_proc_{{0}}'>{0}</td>", Math.Round(num15, num6));

                                double num16 = 0.0;
                                // This is the same WaySale and SalePrice condition as in the
                                // totals pass, so each sale price shown here is also in num.
                                if (Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(dictionary2["SalePrice"], string.Empty, TextCompare: false))) && (Operators.ConditionalCompareObjectEqual(dictionary2["WaySale"], 1, TextCompare: false) || Operators.ConditionalCompareObjectEqual(dictionary2["WaySale"], 3, TextCompare: false)))
                                {
                                    num16 = Conversions.ToDouble(dictionary2["SalePrice"]);
                                }

                                strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", string.Format(text, num16 / (double)num2));
                                // ReviewDescription switches the last cell between the encoded
                                // ReviewTextCoverage and Нет.
                                if (Conversions.ToBoolean(dictionary2["ReviewDescription"]))
                                {
                                    strBuilder.AppendFormat("<td align='center'>{0}</td>", HttpUtility.HtmlEncode(Conversions.ToString(dictionary2["ReviewTextCoverage"])));
                                }
                                else
                                {
                                    strBuilder.AppendFormat("<td align='center'>Нет</td>");
                                }
                                num4 = checked(num4 + 1);
                            }
                        }
                    }
                    finally
                    {
                        if (enumerator3 != null)
                        {
                            enumerator3.Dispose();
                        }
                    }
                }
                catch (Exception ex5)
                {
                    ProjectData.SetProjectError(ex5);
                    ProjectData.ClearProjectError();
                }
            }
            try
            {
                // The footer opening cell has colspan 7 with extendedColumns and 5 otherwise.
                if (extendedColumns)
                {
                    strBuilder.Append("<tfoot><tr><td align='center' colspan='7'>Всего по объектам оценки");
                }
                else
                {
                    strBuilder.Append("<tfoot><tr><td align='center' colspan='5'>Всего по объектам оценки");
                }
                strBuilder.Append(":</td>");
                // The footer amount is num3 divided by num2, on the same scale as the rows.
                strBuilder.AppendFormat("<td class='noprint' align='center'>{0}</td>", string.Format(text, num3 / (double)num2));
                // With a zero total, a single (Н/Д) cell spanning two columns takes the place of
                // the share.
                if (num3 == 0.0)
                {
                    strBuilder.Append("<td align='center' colspan='2'>(Н/Д)</td>");
                }
                else
                {
                    // Otherwise the share is the total taken against itself, which comes out as
                    // 100 for any ordinary non-zero total and is rounded to num6 decimals.
                    strBuilder.AppendFormat("<td align='center'>{0}</td>", Math.Round(new decimal(num3 / (num3 + double.Epsilon) * 100.0), num6));
                }
                // The last footer cell formats num with text and no further division, since num
                // was scaled as it was summed.
                strBuilder.AppendFormat("<td align='center'>{0}</td></tr></tfoot>", string.Format(text, num));
            }
            catch (Exception ex7)
            {
                // Errors in the footer are dropped, and whatever part of it was already appended
                // stays in the output.
                ProjectData.SetProjectError(ex7);
                ProjectData.ClearProjectError();
            }
            return strBuilder.ToString();
        }
        // Sums the non-empty Price values of the used property items in the group.
        private double SumPropertyPrices(IList<PersonalPropertyItem> items, PersonalPropertyGroup group)
        {
            // Applies the same group check, PropertyVUse flag and non-empty Price test as the
            // property loop in BuildPropertyReport, so its result equals the prices that loop adds
            // to num3. Operators.AddObject converts Price to a number during the late-bound
            // addition.
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            double sum = 0.0;
            foreach (PersonalPropertyItem item in items.Where(entry => gartaro.inst.seed.ejw.erw.D(group, entry.A(), out _)))
            {
                IDictionary<string, object> dictionary = serializer.Deserialize<IDictionary<string, object>>(item.ItemInfo);
                if (Conversions.ToBoolean(dictionary["PropertyVUse"]) && Conversions.ToBoolean(Operators.NotObject(Operators.CompareObjectEqual(dictionary["Price"], string.Empty, TextCompare: false))))
                {
                    sum = Conversions.ToDouble(Operators.AddObject(sum, dictionary["Price"]));
                }
            }
            return sum;
        }
        /// <summary>
        /// Writes one block of table rows per team record: a main row, one row per additional
        /// agreement stored as JSON in Phone, and a row of termination text when there is any.
        /// Cells that stand for the whole record carry a rowspan covering the block, while the
        /// address and payment cells and the extra rows sit beside them one row at a time. With no
        /// records, a single placeholder row is written instead.
        /// </summary>
        protected string BuildContractReport(bool showCategory, ManagerProcedureTeamDataSet teamData, bool fullHeight = true, bool markEffective = false)
        {
            StringBuilder strBuilder = new StringBuilder();
            IEnumerator<ManagerProcedureTeamDataSet.TeamRow> enumerator = null;
            if (teamData.TeamTable.S > 0)
            {
                try
                {
                    enumerator = teamData.TeamTable.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        ManagerProcedureTeamDataSet.TeamRow current = enumerator.Current;
                        // num counts the rows in the block: 1 for the main row, one per additional
                        // agreement, and one more when IsLocked is true.
                        int num = 1;
                        List<AdditionalContractInfo> list = new List<AdditionalContractInfo>();
                        if (!current.IsPhoneNull())
                        {
                            // JSON in Phone may deserialize to null, in which case num stays 1 and
                            // no agreement rows are written; when Phone is null, list stays empty.
                            list = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(current.Phone);
                            if (list != null)
                            {
                                // For example, two agreements give num 3, and a locked record
                                // raises it to 4, which becomes rowspan='4'.
                                num = checked(list.Count + 1);
                            }
                        }
                        if (current.IsLocked)
                        {
                            num = checked(num + 1);
                        }
                        // The row span is used only when the record occupies more than one
                        // row.
                        string str2 = Conversions.ToString(Interaction.IIf(num == 1, string.Empty, " rowspan='" + num + "'"));
                        // str8, when set, is an extra header cell written next to each cell of the
                        // main row; it is set only when CreatedAt is null and markEffective is
                        // true.
                        string str8 = string.Empty;
                        if (current.IsCreatedAtNull())
                        {
                            if (markEffective)
                            {
                                str8 = "<th rowspan='1'>Вступил в силу</th>";
                            }
                        }
                        strBuilder.Append("<tr>");
                        strBuilder.AppendFormat("<td align=\"center\"{0}>{1}", str2, str8);
                        strBuilder.Append(HttpUtility.HtmlEncode(current.Status));
                        strBuilder.Append("</td>");
                        // The category cell is written only with showCategory, so main rows have
                        // five or six cells depending on it, as does the placeholder row.
                        if (showCategory)
                        {
                            strBuilder.AppendFormat("<td align=\"center\"{0}>{1}", str2, str8);
                            strBuilder.Append(HttpUtility.HtmlEncode(current.Category));
                            strBuilder.Append("</td>");
                        }
                        strBuilder.AppendFormat("<td align=\"center\"{0}>{1}", str2, str8);
                        strBuilder.Append(HttpUtility.HtmlEncode(TextUtils.FormatPersonName(current.Title, current.Description, current.Name)));
                        strBuilder.Append("</td>");
                        // Address and payment cells carry no rowspan, so they belong to the main
                        // row only, and each agreement row below supplies its own two cells in
                        // these positions.
                        string s = ContractRepository.BuildAddressWithAdditionalContracts(current);
                        strBuilder.AppendFormat("{0}<td align=\"center\">", str8);
                        strBuilder.Append(s);
                        strBuilder.Append("</td>");
                        string s2 = ContractRepository.BuildPaymentText(current);
                        strBuilder.AppendFormat("{0}<td align=\"center\" class='w-150px'>", str8);
                        strBuilder.Append(s2);
                        strBuilder.Append("</td>");
                        strBuilder.AppendFormat("<td align=\"center\"{0}>{1}", str2, str8);
                        strBuilder.Append(HttpUtility.HtmlEncode(ContractRepository.BuildShortName(current)));
                        strBuilder.Append("</td>");
                        strBuilder.Append("</tr>");
                        if (list != null)
                        {
                            using (List<AdditionalContractInfo>.Enumerator enumerator2 = list.GetEnumerator())
                            {
                                while (enumerator2.MoveNext())
                                {
                                    AdditionalContractInfo current2 = enumerator2.Current;
                                    strBuilder.Append("<tr>");
                                    strBuilder.Append("<td align=\"center\">");
                                    // Each agreement row describes it as ДС № with its number and
                                    // signing date plus the text from BuildAdditionalContractText.
                                    // Its second cell holds the amount text built from amount,
                                    // payment type and regularity.
                                    string str10 = "ДС №" + HttpUtility.HtmlEncode(current2.NumberContract);
                                    str10 = str10 + ", дата подписания " + HttpUtility.HtmlEncode(Conversions.ToString(current2.DateContract));
                                    str10 += BuildAdditionalContractText(current2, current);
                                    strBuilder.Append(str10);
                                    strBuilder.Append("</td>");
                                    strBuilder.Append("<td align=\"center\">");
                                    string str11 = ContractRepository.BuildPaymentAmountText(current2.Amount, current2.PaymentType, current2.Regularity);
                                    strBuilder.Append(str11).Append("</td>");
                                    strBuilder.Append("</tr>");
                                }
                            }
                        }
                        // The termination row is added only when the built text is non-empty.
                        string str12 = ContractRepository.BuildTerminationAgreementText(current);
                        if (!string.IsNullOrEmpty(str12))
                        {
                            strBuilder.Append("<tr>");
                            strBuilder.Append("<td align=\"center\">");
                            strBuilder.Append(str12);
                            strBuilder.Append("</td>");
                            strBuilder.Append("</tr>");
                        }
                    }
                }
                finally
                {
                    if (enumerator != null)
                    {
                        enumerator.Dispose();
                    }
                }
            }
            else
            {
                // Placeholder when TeamTable.S is not positive: Н/Д in five cells, or six with
                // showCategory, matching the width of a main row.
                strBuilder.Append("    <tr>");
                strBuilder.Append("            <td align=\"center\">");
                strBuilder.Append("Н/Д");
                strBuilder.Append("</td>");
                if (showCategory)
                {
                    strBuilder.Append("            <td align=\"center\">");
                    strBuilder.Append("Н/Д");
                    strBuilder.Append("</td>");
                }
                strBuilder.Append("            <td align=\"center\">");
                strBuilder.Append("Н/Д");
                strBuilder.Append("</td>");
                strBuilder.Append("            <td align=\"center\">");
                strBuilder.Append("Н/Д");
                strBuilder.Append("</td>");
                strBuilder.Append("            <td align=\"center\">");
                strBuilder.Append("Н/Д");
                strBuilder.Append("</td>");
                strBuilder.Append("            <td align=\"center\">");
                strBuilder.Append("Н/Д");
                strBuilder.Append("</td>");
                strBuilder.Append("</tr>");
            }
            return strBuilder.ToString();
        }
    }
}
