/*
 * Builds HTML fragments for several report sections and returns them as text. Each method pulls
 * records for the current case through abjx, Payments(), Adjustments(), Refunds(), Items() and
 * repository calls, walks them, and appends StringTable fragments as table rows to a
 * StringBuilder. Money is summed in raw units and divided by 1000 only when printed, with a
 * matching format string, when an AppConfig.k() flag asks for thousands; which flag is checked
 * differs from method to method. The two tree reports share AppendTreeLine, which gets its amount
 * cells from FormatAmounts or FormatShortAmounts.
 */
using System;
using System.Collections;
using System.Text;
using System.Data;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using GARTARO.Domain.DebtorDebt;
using OBVEVO.Domain.ItemList;
using System.Linq;
using AmaCore;
using App.Core2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using Dialogs2;

namespace Reports
{

    /// <summary>
    /// Данный класс является основной, для формирования файла-отчета html
    /// </summary>
    public abstract partial class ReportBase
    {
        #region Вывод Табель учета имущества
        /// <summary>
        /// Lists items from Payments() up to the date DATA, then sales stored as JSON in
        /// Adjustments(), and closes with a total row. DATA is compared by date only, so an item
        /// dated on the same day as DATA is included whatever its time.
        /// </summary>
        protected internal string BuildDebtorReport(DateTime DATA)
        {

            System.Text.StringBuilder ret = new System.Text.StringBuilder();
            // Running total, kept in raw units for both loops; it is divided by itogNum only when
            // printed.
            double sum = 0;
            // Remembers the group heading last written, so that consecutive items with the same M
            // share one heading.
            string lastItemType = string.Empty;
            // Divisor for printing: 1 keeps raw amounts; 1000 prints thousands together with the
            // bHB format.
            int itogNum = 1;
            string hndlSumFrmt = StringTable.BQa();
            // Thousands are used when joint ownership is set in the database and UseHighContrast
            // is on, or when joint ownership is not set and UseAntialiasing is on. Any other
            // combination keeps raw units.
            if ((RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && AppConfig.k().UseHighContrast) || (!RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && AppConfig.k().UseAntialiasing))
            {
                //В тыс. руб.
                itogNum = 1000;
                hndlSumFrmt = StringTable.bHB();
            }
            // One item can add up to two rows: one through the dated branch below and one through
            // the aA branch. Both add to sum.
            foreach (var item in Payments().A)
            {
                if (!item.@as())
                {
                    if (System.DateTime.Compare(item.i.Date, DATA.Date) <= 0 && item.H)
                    {
                        // A new heading is written only when M differs from the last heading, so
                        // grouping depends on the order of the input. For example, the M values X,
                        // X, Y, X produce the headings X, Y, X.
                        if (Operators.CompareString(lastItemType, item.M, false) != 0)
                        {
                            lastItemType = item.M;
                            ret.Append(StringTable.bqG() + item.M + StringTable.bqg());
                        }
                        // Each row is the code cell, then a cell from i or a placeholder, then a
                        // cell from j or a placeholder, then the amount cell.
                        ret.Append(StringTable.bqH() + item.C + StringTable.BoV());
                        if (item.@as())
                        {
                            ret.Append(StringTable.bqB());
                        }
                        else
                        {
                            ret.Append(StringTable.BPC() + Conversions.ToString(item.i) + StringTable.BoV());
                        }

                        if (item.au())
                        {
                            ret.Append(StringTable.bqB());
                        }
                        else
                        {
                            ret.Append(StringTable.BPC() + item.j + StringTable.BoV());
                        }
                        // The printed value is f divided by itogNum, but sum receives the
                        // undivided f. For example, f = 2 500 000 with itogNum 1000 prints 2 500
                        // in the thousands format.
                        ret.Append(StringTable.BPe() + string.Format(hndlSumFrmt, item.f / itogNum) + StringTable.bqh());
                        sum += item.f;
                    }
                }
                // This row has a fixed cell from bqI, and its text cell comes from the first
                // amount record loaded for item.I.
                if (item.aA)
                {
                    if (Operators.CompareString(lastItemType, item.M, false) != 0)
                    {
                        lastItemType = item.M;
                        ret.Append(StringTable.bqG() + item.M + StringTable.bqg());
                    }
                    ret.Append(StringTable.bqH() + item.C + StringTable.BoV());
                    ret.Append(StringTable.bqI());
                    string sum2 = AmountQueries.LoadFirst(item.I, null).K;
                    ret.Append(StringTable.bqi() + sum2 + StringTable.bqJ());
                    // The aa text is appended only when bc() is false; otherwise the cell is
                    // closed empty.
                    if (!(item.bc()))
                    {
                        ret.Append(item.aa);
                    }
                    ret.Append(StringTable.BoV());
                    ret.Append(StringTable.BPe());
                    // The amount cell is left empty unless bd() is false and aB is positive. aB is
                    // still added to sum in every case.
                    if (!item.bd() && item.aB > 0)
                    {
                        ret.Append(string.Format(hndlSumFrmt, (item.aB / itogNum)));
                    }
                    ret.Append(StringTable.bqh());
                    sum += item.aB;
                }
            }

            #region Продажи
            // Adjustments whose Category is null are skipped. Every other row is parsed as a
            // DebtSaleData JSON object and gets its own heading, with no check of lastItemType.
            foreach (var item in Adjustments().A)
            {
                if (!item.IsCategoryNull())
                {
                    DebtSaleData debtSaleData = new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<DebtSaleData>(item.Category);

                    // Продажа
                    ret.Append(StringTable.bqG() + EnumTitles.GetTitle(RecordHelper.AssetGroup.DebtorsDebt) + StringTable.bqg());
                    ret.Append(StringTable.bqH() + item.Code + StringTable.BoV());

                    // An empty SoldDate or SoldDocNum prints the same placeholder cell as the
                    // empty date branch above.
                    if (string.IsNullOrEmpty(debtSaleData.SoldDate))
                    {
                        ret.Append(StringTable.bqB());
                    }
                    else
                    {
                        ret.Append(StringTable.BPC() + debtSaleData.SoldDate + StringTable.BoV());
                    }

                    if (string.IsNullOrEmpty(debtSaleData.SoldDocNum))
                    {
                        ret.Append(StringTable.bqB());
                    }
                    else
                    {
                        ret.Append(StringTable.BPC() + debtSaleData.SoldDocNum + StringTable.BoV());
                    }

                    if (string.IsNullOrEmpty(debtSaleData.SoldSum))
                    {
                        ret.Append(StringTable.BPe() + String.Format(hndlSumFrmt, 0d) + StringTable.bqh());
                    }
                    else
                    {
                        ret.Append(StringTable.BPe() + String.Format(hndlSumFrmt, Convert.ToDouble(debtSaleData.SoldSum) / itogNum) + StringTable.bqh());
                        sum += Convert.ToDouble(debtSaleData.SoldSum);
                    }
                }
            }
            #endregion


            // Ничего не найдено
            if (sum == 0)
            {
                // The "nothing found" marker depends on the total and not on the row count, so
                // rows that add up to exactly zero also get it. The marker variant follows the
                // unit choice.
                if (itogNum == 1)
                {
                    ret.Append(StringTable.bqj());
                }
                else
                {
                    ret.Append(StringTable.bqK());
                }
            }

            // The total row is always written, even after the empty marker, and shows sum divided
            // by itogNum.
            ret.Append(StringTable.bqk());
            ret.Append(StringTable.BPe() + String.Format(hndlSumFrmt, (sum / itogNum)) + StringTable.bqh());
            return ret.ToString();
        }

        /// <summary>
        /// Appends the asset-list rows to the builder the caller passes in. Because it returns
        /// ret.ToString(), the result also contains whatever ret held before the call.
        /// </summary>
        protected internal string AppendItemListReport(StringBuilder ret, DateTime dtSpravka)
        {
            //Сформировать список ОИ для отчёта
            List<ItemListSoldInfo> itemListForReport = new List<ItemListSoldInfo>();
            //1. Получить проданные ОИ
            AddSoldItems(dtSpravka, itemListForReport);
            // Each asset kind is loaded for abjx and added in a fixed order. ValuableProperty goes
            // through the nested reader and Receivables through the by-type reader; the other
            // kinds use AddJsonItems.
            AddJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty)), itemListForReport);
            AddJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.MovableProperty)), itemListForReport);
            AddJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Shares)), itemListForReport);
            AddJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities)), itemListForReport);
            AddNestedJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty)), itemListForReport);
            AddJsonItemsByType(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Receivables)), itemListForReport);
            AddJsonItems(RecordRepository2.LoadMatching(abjx, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.IntellectualProperty)), itemListForReport);

            // Property items are added last, after every JSON kind has been collected.
            AddPropertyItems(itemListForReport);
            // OrderBy is stable, so the second OrderBy makes DateSold the main key, and
            // NameTypeItem only breaks ties between equal dates. Items with a null NameTypeItem
            // are dropped here.
            var orderedItems = itemListForReport.Where(x => x.NameTypeItem != null).OrderBy(z => z.NameTypeItem).OrderBy(x => x.DateSold).ToList();
            // sortedItems is the same list object as orderedItems. The items left out above are
            // appended to it at the end in their collection order, unsorted.
            List<ItemListSoldInfo> sortedItems = orderedItems;
            sortedItems.AddRange(itemListForReport.Where(x => x.NameTypeItem == null).ToList());
            //Формируем выходной файл
            int itogNum = 1;
            double sum = 0;
            var hndlSumFrmt = StringTable.BQa();  //обычный формат суммы
            // Unlike BuildDebtorReport, thousands here depend only on UseHighContrast.
            bool tysRub = AppConfig.k().UseHighContrast;

            if (tysRub)
            {
                //В тыс. руб.
                itogNum = 1000;
                hndlSumFrmt = StringTable.bHB();  //формат для вывода в тысячах руб.
            }

            foreach (var item in sortedItems)
            {
                // A mortgagee row shows the mortgagee name and the contract number, and the amount
                // only when Summ is positive. Its Summ is added to the total whatever its sign.
                if (item.OwnedByMortgagee)
                {
                    ret.Append(StringTable.bqL() + item.NameItem + StringTable.bql());
                    ret.Append(StringTable.bqi() + item.MortgageeName + StringTable.bqJ());
                    // When ContractNumber is empty, the cell is closed with nothing in it.
                    if (item.ContractNumber != string.Empty)
                    {
                        ret.Append(item.ContractNumber);
                    }
                    ret.Append(StringTable.BoV());
                    ret.Append(StringTable.BPe());
                    if (item.Summ > 0)
                    {
                        ret.Append(string.Format(hndlSumFrmt, (item.Summ / itogNum)));
                    }
                    ret.Append(StringTable.bqh());
                }
                else
                {
                    ret.Append(StringTable.bqL() + item.NameItem + StringTable.bqM());
                    // DateSold equal to DateTime.MinValue stands for no date and gives an empty
                    // date cell. Other dates are printed in the current culture's short date
                    // format.
                    if (item.DateSold.Equals(DateTime.MinValue))
                    {
                        ret.Append(StringTable.BoV());
                    }
                    else
                    {
                        ret.Append(item.DateSold.ToShortDateString() + StringTable.BoV());
                    }
                    // Unlike the mortgagee branch, this amount cell is printed even when Summ is
                    // zero or negative.
                    ret.Append(StringTable.Boz() + item.ContractNumber + StringTable.bqm() + string.Format(hndlSumFrmt, item.Summ / itogNum) + StringTable.bqh());
                }
                sum += item.Summ;
            }

            // Ничего не найдено
            if (sortedItems.Count == 0)
            {
                // Here emptiness is decided by the item count, so a list whose amounts total zero
                // still gets normal rows and no marker.
                if (itogNum == 1)
                {
                    ret.Append(StringTable.bqj());
                }
                else
                {
                    ret.Append(StringTable.bqK());
                }
            }

            // The total row is always appended and shows sum divided by itogNum.
            ret.Append(StringTable.bqN() + string.Format(hndlSumFrmt, (sum / itogNum)) + StringTable.bqh());
            return ret.ToString();
        }

        #endregion
        #region Вывод Справка с банка
        /// <summary>
        /// Builds the bank balance section from the closing rows for abjx. The section is written
        /// only when Transactions.r is above zero; otherwise the method returns an empty string.
        /// </summary>
        protected string BuildSaleDocumentsReport()
        {
            var ret = new System.Text.StringBuilder();

            int itogNum = 1;
            double sum = 0;

            // This method uses CachedString973 and CachedString974 as its amount formats, not the
            // BQa and bHB pair used by the item reports.
            var hndlSumFrmt = StringTable.CachedString973();  //обычный формат суммы
            bool tysRub = AppConfig.k().UseHighContrast;

            if (tysRub)
            {
                //В тыс. руб.
                itogNum = 1000;
                hndlSumFrmt = StringTable.CachedString974();  //формат для вывода в тысячах руб.
            }

            var BalanceSummForBank = AccountRepository2.LoadClosingRows(abjx);

            if ((BalanceSummForBank.Transactions.r > 0))
            {
                string strSubTitle = StringTable.bqn();  //Среднедневной остаток по расчетным и текущим счетам за период
                // Both blocks read only the first row of Items().A, so that collection needs at
                // least one row. The aD text is parsed as JSON into a dictionary.
                if (!Items().A[0].bt())
                {
                    var dicKOrg = (Dictionary<string, object>)new System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(Items().A[0].aD);
                    if (dicKOrg.ContainsKey(StringTable.Bix()))
                    {
                        // The subtitle switches to the bqO variant only when the Bix entry exists
                        // and the late-bound wn member of that entry compares greater than zero.
                        if (Operators.ConditionalCompareObjectGreater(NewLateBinding.LateGet(RuntimeHelpers.GetObjectValue(dicKOrg[StringTable.Bix()]), null, StringTable.wn(), new object[0], null, null, null), 0, false))
                        {
                            // Среднедневной остаток по расчетным и текущим счетам для оплаты труда за период
                            strSubTitle = StringTable.bqO();
                        }
                    }
                }
                ret.Append(strSubTitle);
                ret.Append(StringTable.bqo());
                // The header shows one of two unit captions, chosen by itogNum.
                ret.AppendFormat(StringTable.bqP(), RuntimeHelpers.GetObjectValue(Interaction.IIf(itogNum == 1, StringTable.nH(), StringTable.aLC())));
                foreach (var banalance in BalanceSummForBank.Transactions.OrderBy(x => x.I))
                {
                    ret.Append(StringTable.BoU());
                    ret.AppendFormat(StringTable.bQx(), banalance.I.ToShortDateString());
                    // Each row prints the absolute value of its fee, while sum keeps the signs.
                    // For example, fees of -100 and 300 print as 100 and 300, and the total line
                    // prints abs(200) = 200.
                    ret.AppendFormat(StringTable.bqF(), string.Format(hndlSumFrmt, (Math.Abs(Convert.ToDouble(banalance.Fee) / itogNum))));
                    ret.Append(StringTable.BoY());
                    sum += Convert.ToDouble(banalance.Fee);
                }
                ret.AppendFormat(StringTable.bqp(), string.Format(hndlSumFrmt, (Math.Abs((sum / itogNum)))));
                ret.Append(StringTable.BoZ());
                var strPersonalAccountsFormYOrg = string.Empty;
                if (!Items().A[0].bt())
                {
                    // The JSON is parsed a second time here, because the dictionary from the
                    // subtitle check went out of scope.
                    var dicKOrg = (Dictionary<string, object>)new System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(Items().A[0].aD);
                    if (dicKOrg.ContainsKey(StringTable.Bix()))
                    {
                        var dicPaccount = RuntimeHelpers.GetObjectValue(dicKOrg[StringTable.Bix()]);
                        if (Operators.ConditionalCompareObjectGreater(NewLateBinding.LateGet(dicPaccount, null, StringTable.wn(), new object[0], null, null, null), 0, false))
                        {
                            ret.Append(StringTable.bqQ());

                            // Личные расчетные счета
                            foreach (var dicPa in (IEnumerable)dicPaccount)
                            {
                                var dicPacc = RuntimeHelpers.GetObjectValue(dicPa);
                                strPersonalAccountsFormYOrg += string.Format(StringTable.bqq(), NewLateBinding.LateIndexGet(dicPacc, new object[] { StringTable.bqR() }, null), NewLateBinding.LateIndexGet(dicPacc, new object[] { StringTable.bqr() }, null), NewLateBinding.LateIndexGet(dicPacc, new object[] { StringTable.bqS() }, null), NewLateBinding.LateIndexGet(dicPacc, new object[] { StringTable.bqs() }, null));
                            }
                        }
                        // This append runs whenever the Bix key exists; when the count check
                        // fails, the string is still empty and nothing is added.
                        ret.Append(strPersonalAccountsFormYOrg);
                    }
                }
            }
            return ret.ToString();
        }
        #endregion

        /// <summary>
        /// Добавить ячейку таблице
        /// </summary>
        private static void AppendTreeLine(StringBuilder ret, string x, string sum, bool fBold = false, int itog = 0)
        {
            // Builds the label cell: one bqT indent piece per pass, then the text, and optional
            // emphasis wrapping. The sum argument is already formatted cell markup and is appended
            // as it is.
            string cn = StringTable.ao();
            int i = itog;

            // The loop runs itog + 1 times because of <=. itog 0 gives 1 indent piece, 8 gives 9
            // and 12 gives 13.
            for (int cnt = 0; cnt <= i; cnt++)
            {
                cn += StringTable.bqT();
            }

            cn += x;

            // Если нужно выделить цветом
            if (fBold)
                cn = StringTable.aCO() + cn + StringTable.aCo();

            ret.Append(StringTable.bQu());
            ret.Append(StringTable.BpE() + cn + StringTable.BoV());
            ret.Append(sum);
            ret.Append(StringTable.BoY());
        }

        #region Вывод Справка о нахождении  (формат 68 и 79)
        /// <summary>
        /// Prints a tree built from abjx and Payments() down to four levels, each row carrying the
        /// four amount cells from FormatAmounts. DATA is not read.
        /// </summary>
        protected internal string BuildTreeReport(DateTime DATA)
        {
            // The list built here is passed to AssetNode.A and AssetNode.a. Both results are
            // handed to tmp.A(...) on a synthetic root with an empty Guid, and the rows below come
            // from walking tmp.A() and each node's A().
            IList a = AssetNode.a(abjx, Payments());
            AssetNode ownerQ = AssetNode.A(a);
            AssetNode ownerOrg = AssetNode.a(a);
            AssetNode tmp = new AssetNode(Guid.Empty, StringTable.bgU(), RecordHelper.AssetsType.a, RecordHelper.PropertyCategory.A);
            tmp.A(ownerQ);
            tmp.A(ownerOrg);

            System.Text.StringBuilder ret = new System.Text.StringBuilder();

            // Levels 0 and 1 have no extra indent, level 2 is indented with 8 and level 3 with 12.
            // Only level 0 and the final root row are emphasised.
            foreach (AssetNode ownerLevel0 in tmp.A())
            {
                AppendTreeLine(ret, ownerLevel0.jyx, FormatAmounts(ownerLevel0), true);

                foreach (var ownerLevel1 in ownerLevel0.A())
                {
                    // Добавляем конец строки
                    if (ownerLevel1.A().Count > 0)
                        ownerLevel1.jyx += StringTable.bqt();

                    AppendTreeLine(ret, ownerLevel1.jyx, FormatAmounts(ownerLevel1));

                    foreach (var ownerLevel2 in ownerLevel1.A())
                    {
                        AppendTreeLine(ret, ownerLevel2.jyx, FormatAmounts(ownerLevel2), false, 8);

                        foreach (var ownerLevel3 in ownerLevel2.A())
                        {
                            AppendTreeLine(ret, ownerLevel3.jyx, FormatAmounts(ownerLevel3), false, 12);
                        }
                    }
                }
            }


            // The root row comes last and serves as the bold total line, computed by FormatAmounts
            // on tmp.
            AppendTreeLine(ret, tmp.jyx, FormatAmounts(tmp), true);
            return ret.ToString();
        }

        /// <summary>
        /// Вывод Справка о нахождении  (формат 164 и 80)
        /// </summary>
        protected internal string BuildAlternateTreeReport()
        {
            // Same walk as BuildTreeReport, but built from Refunds() and printing the two cells
            // from FormatShortAmounts.
            IList a = AssetNode.a(abjx, Refunds());
            AssetNode ownerQ = AssetNode.A(a);
            AssetNode ownerOrg = AssetNode.a(a);
            AssetNode tmp = new AssetNode(Guid.Empty, StringTable.bgU(), RecordHelper.AssetsType.a, RecordHelper.PropertyCategory.A);
            tmp.A(ownerQ);
            tmp.A(ownerOrg);

            System.Text.StringBuilder ret = new System.Text.StringBuilder();


            foreach (AssetNode ownerLevel0 in tmp.A())
            {
                AppendTreeLine(ret, ownerLevel0.jyx, FormatShortAmounts(ownerLevel0), true);

                foreach (AssetNode ownerLevel1 in ownerLevel0.A())
                {
                    // Добавляем конец строки
                    if (ownerLevel1.A().Count > 0)
                        ownerLevel1.jyx += StringTable.bqt();

                    AppendTreeLine(ret, ownerLevel1.jyx, FormatShortAmounts(ownerLevel1));

                    foreach (AssetNode ownerLevel2 in ownerLevel1.A())
                    {
                        AppendTreeLine(ret, ownerLevel2.jyx, FormatShortAmounts(ownerLevel2), false, 8);

                        foreach (AssetNode ownerLevel3 in ownerLevel2.A())
                        {
                            AppendTreeLine(ret, ownerLevel3.jyx, FormatShortAmounts(ownerLevel3), false, 12);
                        }
                    }
                }
            }

            AppendTreeLine(ret, tmp.jyx, FormatShortAmounts(tmp), true);
            return ret.ToString();
        }

        /// <summary>
        /// Собственник - заголовок
        /// Стоимость
        /// Эксплуатируется
        /// Ликвидность
        /// </summary>
        public StringBuilder AppendHeader(StringBuilder ret)
        {
            // The owner/liquidity caption is a format string that gets one of two fillers, chosen
            // by UseHighContrast. The same builder is returned so the call can be chained.
            ret.Append(StringTable.bqU());
            string captionOwnerLiquid = StringTable.bqu();
            if (AppConfig.k().UseHighContrast)
            {
                captionOwnerLiquid = string.Format(captionOwnerLiquid, StringTable.bqV());
            }
            else
            {
                captionOwnerLiquid = string.Format(captionOwnerLiquid, StringTable.bqv());
            }
            ret.Append(captionOwnerLiquid);
            ret.Append(StringTable.bqW());
            return ret;
        }

        /// <summary>
        /// Returns four bqF cells: jzv() first, then three more values. With ShowComments on these
        /// are D(), e() and d(); otherwise F(), e() and f(). The thousands switch here depends on
        /// UseAntialiasing.
        /// </summary>
        public string FormatAmounts(AssetNode a)
        {
            string tableRow = StringTable.bqF();
            int num = 1;
            var ret = new System.Text.StringBuilder();
            string tysRuble = StringTable.CachedString973();

            if (AppConfig.k().UseAntialiasing)
            {
                num = 1000;
                tysRuble = StringTable.CachedString974();
            }
            // The cast to double is applied to the result of the division.
            ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.jzv() / num)));
            if (AppConfig.k().ShowComments)
            {
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.D() / num)));
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.e() / num)));
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.d() / num)));
            }
            else
            {
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.F() / num)));   //Собственность
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.e() / num)));
                ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.f() / num)));   //Невозможно эксплуатировать
            }

            return ret.ToString();
        }

        /// <summary>
        /// Returns two cells, D() and d(). Unlike FormatAmounts, the thousands switch here depends
        /// on UseHighContrast, so the two can use different units under the same settings.
        /// </summary>
        public string FormatShortAmounts(AssetNode a)
        {
            string tableRow = StringTable.bqF();
            int num = 1;
            string tysRuble = StringTable.CachedString973();
            var ret = new System.Text.StringBuilder();

            if (AppConfig.k().UseHighContrast)
            {
                num = 1000;
                tysRuble = StringTable.CachedString974();
            }

            ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.D() / num)));
            ret.AppendFormat(tableRow, string.Format(tysRuble, (double)(a.d() / num)));
            return ret.ToString();
        }
        #endregion

        #region Общие данные
        /// <summary>
        /// Each ReadMetric method opens a new PersonalPropertyReportService on the shared
        /// DbConnectionManager.Connection and returns one export text for abjx. Only the export
        /// call differs between them.
        /// </summary>
        private string ReadMetricC()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportImmovableItems(abjx);
        }

        private string ReadMetricD()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportMovableItems(abjx);
        }

        private string ReadMetricB()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            // The Merged export is called here; ReadMetricA below calls the plain
            // ExportAccountItems.
            return tmp.ExportAccountItemsMerged(abjx);
        }

        private string ReadMetricA()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportAccountItems(abjx);
        }

        private string ReadMetricE()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportSharesItems(abjx);
        }

        private string ReadMetricF()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportOtherSecuritiesItems(abjx);
        }

        private string ReadMetricG()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportValuableItems(abjx);
        }

        private string ReadMetricH()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportDebtorsDebtItems(abjx);
        }

        private string ReadMetricI()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportMeansItems(abjx);
        }

        private string ReadMetricJ()
        {
            PersonalPropertyReportService tmp = new PersonalPropertyReportService(DbConnectionManager.Connection);
            return tmp.ExportCustomGroupItems(abjx);
        }

        /// <summary>
        /// Prints a single bold line for the node built from Payments(), with the four
        /// FormatAmounts cells. DATA is not read.
        /// </summary>
        protected internal string BuildSummaryReport(DateTime DATA)
        {
            StringBuilder ret = new StringBuilder();
            AssetNode own = AssetNode.a(Payments());
            AppendTreeLine(ret, own.jyx, FormatAmounts(own), true);
            return ret.ToString();
        }

        /// <summary>
        /// Same as BuildSummaryReport, but with the two FormatShortAmounts cells.
        /// </summary>
        protected internal string BuildSummaryReportWithTotals(DateTime DATA)
        {
            StringBuilder ret = new StringBuilder();
            AssetNode own = AssetNode.a(Payments());
            AppendTreeLine(ret, own.jyx, FormatShortAmounts(own), true);
            return ret.ToString();
        }

        /// <summary>
        /// [08] Для МФО употребляется для указания номера расчетного счета
        /// </summary>
        private string PadEmptyValue(string Str, int lenth = 2)
        {
            // Only an empty string is padded: with lenth 4, an empty value becomes four
            // underscores. Non-empty text is returned unchanged, even if it is shorter than lenth.
            return (Str == string.Empty) ? Str.PadLeft(lenth, '_') : Str;
        }
        #endregion
        #region Вывод Сведения о договорных отношениях с ресурсоснабжающими организациями

        /// <summary>
        /// Lists counterparties from CreditorRegistryDataSet, filled for abjx and DATA, that have a
        /// positive balance.
        /// </summary>
        protected string BuildPaymentScheduleReport(DateTime DATA)
        {
            StringBuilder ret = new StringBuilder();
            CreditorRegistryDataSet tmp = new CreditorRegistryDataSet();
            DataSetLoader.FillByStatus(abjx, 2, 0, DATA, tmp, false);
            int i = 1;
            //  Получить контрагентов
            foreach (var item in tmp.A)
            {
                // Рассчитать дебеторку/кредиторку
                double dcSum = AmountQueries.GetAmountForPeriodAndType(abjx, item.a, 2, DATA, 0, 1) - LedgerRepository.GetAmountWithFallback(abjx, item.a, 2, DATA, 0, 1);
                // Joins three row fields between StringTable separators. Empty fields are padded
                // with underscores to 4, 8 and 16 characters, so an empty second field appears as
                // eight underscores.
                string param = StringTable.bqw() + this.PadEmptyValue(RecordHelper.GetRowString(item, StringTable.bqX(), RecordHelper.ColumnSource.c), 4) + StringTable.bqx() + this.PadEmptyValue(RecordHelper.GetRowString(item, StringTable.bqY(), RecordHelper.ColumnSource.c), 8) + StringTable.bMR() + this.PadEmptyValue(RecordHelper.GetRowString(item, StringTable.bqy(), RecordHelper.ColumnSource.c), 16);
                string param2 = TextUtils.JoinParts(RecordHelper.GetRowString(item, StringTable.aFf(), RecordHelper.ColumnSource.c), RecordHelper.GetRowString(item, StringTable.aFg(), RecordHelper.ColumnSource.c), RecordHelper.GetRowString(item, StringTable.aFH(), RecordHelper.ColumnSource.c), RecordHelper.GetRowString(item, StringTable.aFh(), RecordHelper.ColumnSource.c), TextUtils.JoinMode.Standard);
                if (dcSum > 0)
                {
                    // Если есть дебеторка/кредиторка то выводим в виде строки таблицы
                    ret.Append(StringTable.bqZ());
                    ret.Append(StringTable.bqz() + Conversions.ToString(i) + StringTable.bRA());
                    ret.Append(StringTable.bRa() + param + StringTable.bRA());
                    ret.Append(StringTable.bRa() + RecordHelper.GetRowString(item, StringTable.aFI(), RecordHelper.ColumnSource.c) + StringTable.bRA());
                    // This balance is printed with a fixed format string and is never divided by
                    // 1000.
                    ret.Append(StringTable.bRB() + dcSum.ToString(StringTable.CachedString943()) + StringTable.bRb());
                    ret.Append(StringTable.bRC());
                    ret.Append(StringTable.bRa() + param2 + StringTable.bRA());
                    ret.Append(StringTable.BoY());
                    // Row numbers count only printed rows. Balances of 500, -20 and 300 give rows
                    // numbered 1 and 2. checked makes an overflow throw.
                    i = checked(i + 1);
                }
            }

            // ret starts empty, so a length of zero means no counterparty had a positive balance.
            // A row of six empty cells is written instead.
            if (ret.Length == 0)
            {
                // Если данных нет то выводим пустую строку таблицы
                ret.Append(StringTable.bqZ());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.bRC());
                ret.Append(StringTable.BoY());
            }

            return ret.ToString();
        }
        #endregion

        #region Вывод перечня документов в ФИАС
        /// <summary>
        /// Loads the records for each Guid, sorts them together, and writes one block per record
        /// between an opening and a closing StringTable fragment.
        /// </summary>
        protected internal string BuildMultiDocumentReport(Guid[] GuidArr)
        {
            StringBuilder ret = new StringBuilder();
            ret.Append(StringTable.bRc());
            Loans();

            /* Получить набор документов БЗ */
            BankContactCollection docList = new BankContactCollection();
            foreach (var argGuid in GuidArr)
            {
                // Every Guid's rows are merged into one collection so that a single DataView can
                // sort them all.
                docList.Merge(AddressRepository.LoadByKey(argGuid, null, null));
            }
            DataView dv = new DataView(docList.A);
            dv.Sort = StringTable.Ks();
            var ListObject = new ArrayList();
            foreach (DataRowView drv in dv)
            {
                ListObject.Add(((BankContactCollection.ContactRow)drv.Row).A);
            }
            // GuidArr is replaced by the A values read back in the sorted view order. The second
            // loop therefore follows the Ks sort, not the caller's order.
            GuidArr = (Guid[])ListObject.ToArray(typeof(Guid));
            foreach (Guid argGuid in GuidArr)
            {
                var argPdr = new CreditorRegistryDataSet();
                AmountQueries.LoadByPair(abjx, argGuid, argPdr);
                // The display address has each Vj fragment replaced with d before it is printed.
                var NameNpa = (AddressRepository.GetDisplayAddress(argGuid, true, false)).Replace(StringTable.Vj(), StringTable.d());

                ret.Append(StringTable.bRD() + NameNpa);
                // This field is read from abks and does not depend on argGuid, so every block gets
                // the same value.
                ret.Append(StringTable.bRd() + DebtorRepository.GetDebtorField(abks, null, null));
                ret.Append(StringTable.bRE() + Conversions.ToString(AmountQueries.GetAmountByTwoKeys(abjx, argGuid)));
                ret.Append(StringTable.bRe());
            }
            // The closing fragment is written even when GuidArr is empty, giving just the opening
            // and closing fragments.
            ret.Append(StringTable.bRF());
            return ret.ToString();
        }
        #endregion
    }
}
