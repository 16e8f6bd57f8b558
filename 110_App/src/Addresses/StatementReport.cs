/*
 * Builds the text of statement report sections for a ReportControl. WriteSection matches each
 * statistic row's upper-cased code against a fixed set of keys, picks a generator for it, and
 * stores the generated text back into the flag table; codes it does not match go to the base
 * class. The generators assemble markup tables from StringTable fragments: debtor balances,
 * per-company sums of item amounts, a blank template, and month-by-month accrual tables. Month
 * tables take their columns from GetMonthColumns, which starts at the first date from ai(), and
 * BuildTableHalf renders them as two consecutive tables. BuildReport and BuildPeriodTable compute
 * per-entry accruals on a 360-day basis over thirteen monthly columns, using the rate from
 * GetColumnMap.
 */
using System;
using System.Collections;
using System.Linq;
using System.Runtime.CompilerServices;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Addresses
{
    /// <summary>
    /// ComVisible(true) exposes the public members of this type to COM callers.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class StatementReport : global::App.Reporting2.ReportControl
    {
        /// <summary>
        /// Markup fragments read once per instance. tableStart and tableEnd bracket every table the
        /// builders produce, and emptyCell fills each cell that has no value, including the
        /// placeholder rows written when a table has nothing to show.
        /// </summary>
        string tableStart = StringTable.bnt();
        string tableEnd = StringTable.BoZ();
        string emptyCell = StringTable.brX();

        /// <summary>
        /// Forwards the ids to ReportControl after AppConfig.ComponentGuid03, passing fourthId
        /// ahead of thirdId, so the base receives them in the order first, second, fourth, third,
        /// fifth.
        /// </summary>
        public StatementReport(System.Guid firstId, System.Guid secondId, System.Guid thirdId, System.Guid fourthId, System.Guid fifthId) : base(global::AmaCore.AppConfig.ComponentGuid03, firstId, secondId, fourthId, thirdId, fifthId)
        {
        }

        /// <summary>
        /// Produces the text for one section row and records it in table. Guards are tried top to
        /// bottom and the first key equal to the code wins; each matching arm only sets result. The
        /// default arm hands the whole row to base.WriteSection and returns, so neither table.A nor
        /// Bd runs here for codes this class does not handle.
        /// </summary>
        protected override void WriteSection(System.Guid sectionId, global::CreditorRegistry.InternalDataSet.FlagTable table, global::CreditorRegistry.StatisticDataSet.StatisticRow row)
        {
            // The code is upper-cased before matching, so a row matches whatever casing it arrives
            // in, while each key is compared by exact string equality against the upper-cased
            // text.
            string d = row.C.ToUpper();
            string result = string.Empty;
            switch (d)
            {
                case var switchValue when switchValue == StringTable.dWB():
                    {
                        // base.Sku calls the base class's member; the unqualified Sku calls
                        // further down resolve to the Sku declared at the end of this class.
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWb():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWC():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWc():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWD():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWd():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWE():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWe():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWF():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWf():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWG():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.dWg():
                    {
                        result = base.Sku(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUu():
                    {
                        // Name, RenderLegend, Category, RenderTotals, RenderDetailBlock and
                        // RenderChartBlock receive the upper-cased code d rather than row.C.
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUV():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUv():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUW():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUw():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUX():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUx():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUY():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUy():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUZ():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EUz():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuA():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eua():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuB():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eub():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuC():
                    {
                        result = Name(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Euc():
                    {
                        result = RenderLegend(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuD():
                    {
                        result = RenderLegend(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eud():
                    {
                        result = RenderLegend(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuE():
                    {
                        result = RenderLegend(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eue():
                    {
                        result = Category(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuF():
                    {
                        result = Category(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Euf():
                    {
                        result = Category(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuG():
                    {
                        result = Category(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eug():
                    {
                        result = RenderTotals(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuH():
                    {
                        result = RenderTotals(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuJ():
                    {
                        result = RenderDetailBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Euj():
                    {
                        result = RenderDetailBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuK():
                    {
                        result = RenderDetailBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Euk():
                    {
                        result = RenderDetailBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuL():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eul():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuM():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eum():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EuN():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.Eun():
                    {
                        result = RenderChartBlock(d);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVd():
                    {
                        // The next four arms ignore the code and return a whole table built from
                        // the current data.
                        result = BuildDebtorsTable();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVE():
                    {
                        result = BuildBlankTable();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVe():
                    {
                        result = BuildCompanySummary();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVF():
                    {
                        result = BuildPurchasesTable();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVf():
                    {
                        // Shows the first column-map rate as a percentage rounded to two decimals,
                        // formatted with the current culture and followed by a fixed suffix; a
                        // rate of 0.0825, for example, gives 8.25.
                        result = Math.Round(100d * GetColumnMap().A[0].F, 2).ToString() + StringTable.CachedString950();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVG():
                    {
                        // Built without line breaks, so the accrual tables are stored as one
                        // continuous string.
                        result = BuildReport(false);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVg():
                    {
                        // Each of the five keys bOd, bOG, bOf, bOI and bOE gets three arms: the
                        // text Sku picks from the sign of Category().c, and the absolute values of
                        // Category().c and Category().D for that key. The sign is therefore
                        // carried only by the first of the three.
                        result = Sku(StringTable.bOd());
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVH():
                    {
                        result = Math.Abs(base.Category().c(StringTable.bOd())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVh():
                    {
                        result = Math.Abs(base.Category().D(StringTable.bOd())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVI():
                    {
                        result = Sku(StringTable.bOG());
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVi():
                    {
                        result = Math.Abs(base.Category().c(StringTable.bOG())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVJ():
                    {
                        result = Math.Abs(base.Category().D(StringTable.bOG())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVj():
                    {
                        result = Sku(StringTable.bOf());
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVK():
                    {
                        result = Math.Abs(base.Category().c(StringTable.bOf())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVk():
                    {
                        result = Math.Abs(base.Category().D(StringTable.bOf())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVL():
                    {
                        result = Sku(StringTable.bOI());
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVl():
                    {
                        result = Math.Abs(base.Category().c(StringTable.bOI())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVM():
                    {
                        result = Math.Abs(base.Category().D(StringTable.bOI())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVm():
                    {
                        result = Sku(StringTable.bOE());
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVN():
                    {
                        result = Math.Abs(base.Category().c(StringTable.bOE())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVn():
                    {
                        result = Math.Abs(base.Category().D(StringTable.bOE())).ToString();
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVO():
                    {
                        // A table of row titles with no cell data. The first title fills the first
                        // header cell, and each later title becomes a row of empty cells under a
                        // lead column, thirteen month columns and the quarter columns. Two titles
                        // give one body row.
                        result = BuildTable(new[] { StringTable.EVq(), StringTable.EVR() }, true, true, null, false);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVo():
                    {
                        result = BuildTable(new[] { StringTable.EVq(), StringTable.EVR() }, true, true, null, false);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVP():
                    {
                        // Three titles give two body rows.
                        result = BuildTable(new[]
                        {
                            StringTable.EVq(),
                            StringTable.EVr(),
                            StringTable.EVR()
                        }, true, true, null, false);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVp():
                    {
                        // Twenty-three titles give twenty-two body rows of empty cells.
                        result = BuildTable(new[]
                        {
                            StringTable.EVq(),
                            StringTable.EVS(),
                            StringTable.EVs(),
                            StringTable.EVT(),
                            StringTable.EVt(),
                            StringTable.EVU(),
                            StringTable.EVu(),
                            StringTable.EVV(),
                            StringTable.EVv(),
                            StringTable.aCg(),
                            StringTable.EVW(),
                            StringTable.EVw(),
                            StringTable.EVX(),
                            StringTable.EVx(),
                            StringTable.EVY(),
                            StringTable.EVy(),
                            StringTable.EVZ(),
                            StringTable.EVz(),
                            StringTable.EvA(),
                            StringTable.Eva(),
                            StringTable.EvB(),
                            StringTable.GetString23472(),
                            StringTable.Evb()
                        }, true, true, null, false);
                        break;
                    }

                case var switchValue when switchValue == StringTable.EVQ():
                    {
                        // withQuarters is false here, so only the lead column and the thirteen
                        // month columns appear: fourteen in all, split seven and seven, each 80 /
                        // 7 = 11 percent wide.
                        result = BuildTable(new[]
                        {
                            StringTable.Bey(),
                            StringTable.EvC(),
                            StringTable.Evc()
                        }, true, false, null, false);
                        break;
                    }

                default:
                    {
                        base.WriteSection(sectionId, table, row);
                        return;
                    }
            }

            // Stores the generated text together with the row's other values. row.C is passed
            // unchanged, not the upper-cased d. Bd is called after every row this method writes
            // itself.
            table.A(sectionId, row.b, row.C, row.a, row.B, result, row.c, true, row.E);
            Bd();
        }

        /// <summary>
        /// Joins the accrual tables from BuildPeriodTable. When DebtorRepository.HasDefaultDebtor
        /// reports a default debtor, the type 10 table comes first, followed by a separator
        /// fragment; the type 3 table is always added. The result therefore holds one table or two.
        /// </summary>
        public string BuildReport(bool withNewLines = false)
        {
            bool hasDefault = DebtorRepository.HasDefaultDebtor(abks, null);
            string result = string.Empty;
            if (hasDefault)
            {
                result = result + BuildPeriodTable(10L, withNewLines) + StringTable.bQT();
            }

            // The line break is added even when only the type 3 table is produced.
            if (withNewLines)
                result += Environment.NewLine;

            result += BuildPeriodTable(3L, withNewLines);
            return result;
        }

        /// <summary>
        /// Builds a table with one row per loaded entry and thirteen monthly accrual columns, then
        /// appends a footnote and the grand total. Each value is amount × rate × days / 360,
        /// rounded to two decimals.
        /// </summary>
        public string BuildPeriodTable(long securityType, bool withNewLines = false)
        {
            // GetMonthColumns starts from the same date, so the first accrual column lines up with
            // the first month header.
            var startDate = ai().A[0].h;
            double rate = GetColumnMap().A[0].F;
            var entries = new CreditorRegistryDataSet();
            var ownerId = abjx;
            // The checked cast throws OverflowException for a securityType outside 0 to 255; the
            // callers in this class pass 10 and 3.
            var kind = checked((byte)securityType);
            var maxDate = DateTime.MaxValue;
            var untilDate = maxDate.AddDays(-1d);
            var entryType = (byte)4;
            var entryFlag = (byte)0;
            AmountQueries.LoadDailyEntries(ownerId, kind, untilDate, entryType, entryFlag, entries);
            // Slot 0 of rowTitles holds the header text, and body rows fill the slots after it,
            // sized from entries.a.aZ. cells has one row per body row and 13 columns, one per
            // monthly period. This matches the 13 month columns GetMonthColumns produces when
            // withLeadColumn and withQuarters are both false.
            string[] rowTitles = new string[checked(entries.a.aZ + 1)];
            string[,] cells = new string[checked(entries.a.aZ - 1 + 1), 13];
            bool hasDefault = DebtorRepository.HasDefaultDebtor(abks, null);
            // The header number is 4 when a default debtor exists and this is not the type 10
            // table, and 3 otherwise. Type 3 with a default debtor gives 4; type 10 gives 3. IIf
            // returns object, hence the GetObjectValue call before formatting.
            rowTitles[0] = string.Format(StringTable.EvD(), RuntimeHelpers.GetObjectValue(Interaction.IIf(hasDefault && securityType != 10L, 4, 3)));
            int i = 1;
            double total = default;
            // With no entries the loop is skipped, and the table has only its header rows and a
            // zero total.
            if (entries.a.aZ > 0)
            {
                // Rows follow the order from SortEntityRows. i tracks the matching slot, so
                // rowTitles[i] and cells[i - 1, ...] describe the same entry.
                foreach (var entry in AmountQueries.SortEntityRows(entries.a.ToArray()))
                {
                    // Fee2 serves both as the row title and as the amount being accrued.
                    double amount = Convert.ToDouble(entry.Fee2);
                    rowTitles[i] = amount.ToString();
                    int j = 0;
                    do
                    {
                        // Every period counts 30 days except the first, which counts only the days
                        // left in the start month on a 30-day basis. A start on day 10 gives 20
                        // days; a start on day 30 or 31 gives 0.
                        int days = 30;
                        if (j == 0)
                        {
                            days = checked(30 - Math.Min(startDate.Day, 30));
                        }

                        // Example: amount 100000 and rate 0.12 give 666.67 for a 20-day first
                        // period and 1000 for each 30-day period, so the 13 columns total
                        // 12666.67. total adds the rounded values, so it equals the sum of the
                        // displayed cells.
                        double value = Math.Round(amount * rate * days / 360d, 2);
                        total += value;
                        // The Evd format is used for both the cells and the total, so they print
                        // alike.
                        cells[checked(i - 1), j] = value.ToString(StringTable.Evd());
                        j = checked(j + 1);
                    }
                    while (j <= 12);

                    i = checked(i + 1);
                }
            }

            string note = string.Empty;
            // Added only when a default debtor exists. The number then matches the header number:
            // 4 for type 3 and 3 for type 10.
            if (hasDefault)
                note = string.Format(StringTable.EvE(), RuntimeHelpers.GetObjectValue(Interaction.IIf(securityType == 3L, 4, 3)));
            // Late-bound VB operators join the table, a line break or the ao fragment depending on
            // withNewLines, the footnote and the formatted total. Late binding is used because IIf
            // yields object.
            return Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.AddObject(Operators.AddObject(BuildTable(rowTitles, false, false, cells, withNewLines), Interaction.IIf(withNewLines, Environment.NewLine, StringTable.ao())), StringTable.Eve()), note), StringTable.EvF()), total.ToString(StringTable.Evd())), StringTable.bUa()));
        }

        /// <summary>
        /// Builds the debtor table for the owner abjx: a header, one numbered row per debtor with
        /// its code, balance, created date and city, and a totals row. Every row has six cells, and
        /// the fifth is always emptyCell.
        /// </summary>
        private string BuildDebtorsTable()
        {
            var o = new System.Text.StringBuilder();
            o.Append(tableStart);      // Заголовок
            o.Append(StringTable.Evf());
            o.Append(StringTable.EvG());
            o.Append(StringTable.Evg());
            o.Append(StringTable.EvH());
            o.Append(StringTable.Evh());
            o.Append(StringTable.EvI());
            o.Append(StringTable.Evi());
            o.Append(StringTable.BoY());
            double total = 0d;
            int index = 0;
            // index numbers the rows from 1 in the order Debtors yields them. total sums every
            // balance, negative ones included.
            foreach (var debtor in OrderDataAccess.FetchByIdWithFlag(abjx, false).Debtors)
            {
                index = checked(index + 1);
                total += debtor.Balance;
                o.Append(StringTable.BoU());
                o.Append(StringTable.BPC() + Conversions.ToString(index) + StringTable.BoV());
                o.Append(StringTable.BPC() + debtor.Code + StringTable.BoV());
                o.Append(StringTable.BPC() + Conversions.ToString(debtor.Balance) + StringTable.BoV());
                // A null created date or city is written as emptyCell, which keeps the six-cell
                // layout.
                if (!debtor.IsCreatedDateNull())
                {
                    o.Append(StringTable.BPC() + Conversions.ToString(debtor.CreatedDate) + StringTable.BoV());
                }
                else
                {
                    o.Append(emptyCell);
                }

                o.Append(emptyCell);
                if (!debtor.IsCityNull())
                {
                    o.Append(StringTable.BPC() + debtor.City + StringTable.BoV());
                }
                else
                {
                    o.Append(emptyCell);
                }

                o.Append(StringTable.BoY());
            }

            // The filler row depends on the sum, not on the debtor count. It appears when there
            // are no debtors, and also when balances cancel out, for example 500 and -500; in that
            // case it follows their rows.
            if (total == 0d)
            {
                o.Append(StringTable.BoU());
                o.Append(emptyCell);
                o.Append(emptyCell);
                o.Append(emptyCell);
                o.Append(emptyCell);
                o.Append(emptyCell);
                o.Append(emptyCell);
                o.Append(StringTable.BoY());
            }

            o.Append(StringTable.BoU());      // Итог
            o.Append(emptyCell);
            o.Append(StringTable.EvJ());
            // The total cell is wrapped in bnY and bnZ rather than the BPC and BoV pair used for
            // ordinary cells.
            o.Append(StringTable.bnY() + Conversions.ToString(total) + StringTable.bnZ());
            o.Append(emptyCell);
            o.Append(emptyCell);
            o.Append(emptyCell);
            o.Append(StringTable.BoY());
            o.Append(tableEnd);
            return o.ToString();
        }

        /// <summary>
        /// Returns a two-column table with two blank rows and a totals row holding the EvJ label
        /// and an empty value. It reads no data.
        /// </summary>
        private string BuildBlankTable()
        {
            var ss = new System.Text.StringBuilder();
            ss.Append(tableStart);  // Заголовок
            ss.Append(StringTable.Evf());
            ss.Append(StringTable.Evj());
            ss.Append(StringTable.EvK());
            ss.Append(StringTable.BoY());
            ss.Append(StringTable.BoU());
            ss.Append(emptyCell);
            ss.Append(emptyCell);
            ss.Append(StringTable.BoY());
            ss.Append(StringTable.BoU());
            ss.Append(emptyCell);
            ss.Append(emptyCell);
            ss.Append(StringTable.BoY());
            {

                // Итог
                ss.Append(StringTable.BoU());
                ss.Append(StringTable.EvJ());
                ss.Append(emptyCell);
                ss.Append(StringTable.BoY());
            }

            ss.Append(tableEnd);
            return ss.ToString();
        }

        /// <summary>
        /// Lists the items from am().A whose group passes IsIncludedGroup, under company heading
        /// rows. Each item where Be() is false and o is true gets a numbered row. A totals row for
        /// the E and e columns follows, and the EvP fragment comes after the table.
        /// </summary>
        private string BuildPurchasesTable()
        {
            var sa = new System.Text.StringBuilder();
            sa.Append(tableStart);  // Заголовок
            sa.Append(StringTable.Evf());
            sa.Append(StringTable.EvG());
            sa.Append(StringTable.Evk());
            sa.Append(StringTable.EvL());
            sa.Append(StringTable.Evl());
            sa.Append(StringTable.EvM());
            sa.Append(StringTable.BoY());
            double[] totals = new double[2];
            // currentCompany starts empty, so a first item with a null or empty M gets no heading.
            string currentCompany = string.Empty;
            int number = 0;
            foreach (var item in am().A)
            {
                if (IsIncludedGroup(item.B))
                {
                    {
                        // A heading is written whenever M changes from the previous included item,
                        // so one company's items share a single heading only if they are adjacent.
                        // A null M and an empty M count as the same company. The heading is
                        // written even if none of that company's items produce a row.
                        if ((currentCompany ?? "") != (item.M ?? ""))
                        {
                            currentCompany = item.M;
                            sa.Append(StringTable.Evm() + item.M + StringTable.bqg());
                        }

                        if (!item.Be() && item.o)
                        {
                            // number counts only the rows actually written, so skipped items leave
                            // no gaps in the numbering.
                            number = checked(number + 1);
                            sa.Append(StringTable.BoU());
                            sa.Append(StringTable.Cau() + Conversions.ToString(number) + StringTable.BoV());
                            sa.Append(StringTable.EvN() + item.C + StringTable.BoV());
                            // When ai() is true, the Evn fragment replaces the d value in that
                            // cell.
                            if (item.ai())
                            {
                                sa.Append(StringTable.Evn());
                            }
                            else
                            {
                                sa.Append(StringTable.Cau() + Conversions.ToString(item.d) + StringTable.BoV());
                            }

                            sa.Append(StringTable.Cau() + Conversions.ToString(item.E) + StringTable.BoV());
                            sa.Append(StringTable.Cau() + Conversions.ToString(item.e) + StringTable.BoV());
                            {
                                // Итог
                                totals[0] += item.E;
                                totals[1] += item.e;
                                sa.Append(StringTable.BoY());
                            }
                        }
                    }
                }
            }

            // As in the debtor table, the blank five-cell row is added whenever the two sums add
            // to zero. This also happens when they cancel, for example 100 and -100.
            if (totals[0] + totals[1] == 0d)
            {
                sa.Append(StringTable.BoU());
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(StringTable.BoY());
            }

            {
                // Итог
                sa.Append(StringTable.BoU());
                sa.Append(StringTable.EvO());
                // totals[0] and totals[1] hold the E and e sums of the written rows only.
                sa.Append(StringTable.Evo() + Conversions.ToString(totals[0]) + StringTable.bnZ());
                sa.Append(StringTable.Evo() + Conversions.ToString(totals[1]) + StringTable.bnZ());
                sa.Append(StringTable.BoY());
                sa.Append(tableEnd);
                sa.Append(StringTable.EvP());
                return sa.ToString();
            }
        }

        /// <summary>
        /// A group is included when the first row loaded by BalanceRepository.LoadByOwner for it
        /// has b true, or when it equals one of eight listed AssetGroup values. The repository
        /// check is evaluated first, so it runs for every item, and reading A[0] assumes the load
        /// returns at least one row.
        /// </summary>
        private bool IsIncludedGroup(Guid groupId)
        {
            bool result;
            if (BalanceRepository.LoadByOwner(groupId).A[0].b || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShowAll) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts) || groupId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ExtrafloatingOthers))
            {
                result = true;
            }
            else
            {
                result = false;
            }

            return result;
        }

        private void AddToTotal(Hashtable totals, string key, double amount)
        {
            totals[key] = Conversions.ToDouble(totals[key]) + amount;
        }

        /// <summary>
        /// Summarises the items from am().A by company, skipping the long investment, short
        /// investment, value added tax and cash asset groups. Each company row shows the E sum, the
        /// E minus e balance, the e sum, and the company's percentage shares of the total e and the
        /// total E. A totals row follows.
        /// </summary>
        private string BuildCompanySummary()
        {
            var sa = new System.Text.StringBuilder();
            sa.Append(tableStart);  // Заголовок
            sa.Append(StringTable.Evf());
            sa.Append(StringTable.Evp());
            sa.Append(StringTable.EvQ());
            sa.Append(StringTable.Evq());
            sa.Append(StringTable.EvR());
            sa.Append(StringTable.Evr());
            sa.Append(StringTable.EvS());
            sa.Append(StringTable.BoY());
            // totals holds, by index: 0 the E sum, 1 the sum of E minus e, 2 the e sum, 3 the
            // summed e shares, and 4 the summed E shares.
            double[] totals = new double[5];
            var buyTotals = new Hashtable();
            var sellTotals = new Hashtable();
            var balanceTotals = new Hashtable();
            // companies keeps first-appearance order and alone decides which companies get a row.
            // The three Hashtables are keyed by the same M ?? "" text.
            var companies = new ArrayList();
            // Because currentCompany starts empty, a leading run of items with a null or empty M
            // never enters the registration branch.
            string currentCompany = string.Empty;
            foreach (var item in am().A)
            {
                if (item.B != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments) && item.B != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments) && item.B != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax) && item.B != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets))
                {
                    {
                        if ((currentCompany ?? "") != (item.M ?? ""))
                        {
                            currentCompany = item.M;
                            // A company can reappear after another one. The Contains check stops
                            // Hashtable.Add from throwing on a duplicate key and keeps that
                            // company to a single row.
                            if (!companies.Contains(item.M ?? ""))
                            {
                                companies.Add(item.M ?? "");
                                buyTotals.Add(item.M ?? "", 0d);
                                sellTotals.Add(item.M ?? "", 0d);
                                balanceTotals.Add(item.M ?? "", 0d);
                            }
                        }

                        // Only items where Be() is false and o is true count toward the sums, the
                        // same rule BuildPurchasesTable uses.
                        if (!item.Be() && item.o)
                        {
                            AddToTotal(buyTotals, item.M ?? "", item.E);
                            AddToTotal(sellTotals, item.M ?? "", item.e);
                            AddToTotal(balanceTotals, item.M ?? "", item.E - item.e);
                            {
                                totals[0] += item.E;
                                // totals[1] adds E minus e for each item, so it equals totals[0]
                                // minus totals[2] up to floating-point rounding.
                                totals[1] += item.E - item.e;
                                totals[2] += item.e;
                            }
                        }
                    }
                }
            }

            foreach (string company in companies)
            {
                sa.Append(StringTable.BoU());
                sa.Append(StringTable.BPC() + company + StringTable.BoV());
                sa.Append(StringTable.BPC() + Conversions.ToString(Conversions.ToDouble(buyTotals[company])) + StringTable.BoV());
                sa.Append(StringTable.BPC() + Conversions.ToString(Conversions.ToDouble(balanceTotals[company])) + StringTable.BoV());
                sa.Append(StringTable.BPC() + Conversions.ToString(Conversions.ToDouble(sellTotals[company])) + StringTable.BoV());
                double share = 0d;
                // When the e total is zero, the share stays 0 and nothing is added to totals[3],
                // so no division by a zero total takes place. The E share below follows the same
                // rule.
                if (totals[2] != 0d)
                {
                    // Each share is rounded before it is summed, so totals[3] and totals[4] can
                    // miss 100 slightly. Three companies with equal sums give 33.33 each and 99.99
                    // in total.
                    share = Math.Round(100d * Conversions.ToDouble(sellTotals[company]) / totals[2], 2);
                    totals[3] += share;
                }

                sa.Append(StringTable.BPC() + Conversions.ToString(share) + StringTable.BoV());
                share = 0d;
                if (totals[0] != 0d)
                {
                    share = Math.Round(100d * Conversions.ToDouble(buyTotals[company]) / totals[0], 2);
                    totals[4] += share;
                }

                sa.Append(StringTable.BPC() + Conversions.ToString(share) + StringTable.BoV());
                sa.Append(StringTable.BoY());
            }

            // A placeholder row of six empty cells is written when no company was registered.
            if (companies.Count == 0)
            {
                sa.Append(StringTable.BoU());
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(emptyCell);
                sa.Append(StringTable.BoY());
            }

            {
                // Итог
                sa.Append(StringTable.BoU());
                sa.Append(StringTable.EvJ());
                sa.Append(StringTable.bnY() + Conversions.ToString(totals[0]) + StringTable.bnZ());
                sa.Append(StringTable.bnY() + Conversions.ToString(totals[1]) + StringTable.bnZ());
                sa.Append(StringTable.bnY() + Conversions.ToString(totals[2]) + StringTable.bnZ());
                sa.Append(StringTable.bnY() + Conversions.ToString(totals[3]) + StringTable.bnZ());
                sa.Append(StringTable.bnY() + Conversions.ToString(totals[4]) + StringTable.bnZ());
                sa.Append(StringTable.BoY());
                sa.Append(tableEnd);
                return sa.ToString();
            }
        }

        /// <summary>
        /// Returns empty text when there are no titles. Otherwise it computes the month columns
        /// once and concatenates the tables for their first and second halves, both built from the
        /// same titles and cells.
        /// </summary>
        private string BuildTable(string[] rowTitles, bool withLeadColumn = false, bool withQuarters = false, string[,] cells = null, bool withNewLines = false)
        {
            string result;
            if (rowTitles.Length == 0)
            {
                result = string.Empty;
            }
            else
            {
                var columns = GetMonthColumns(withLeadColumn, withQuarters);
                result = BuildTableHalf(columns, ColumnHalf.First, rowTitles, cells, withNewLines) + BuildTableHalf(columns, ColumnHalf.Second, rowTitles, cells, withNewLines);
            }

            return result;
        }

        /// <summary>
        /// Renders one half of columns as a table. It writes a header row with rowTitles[0] and the
        /// column labels, a row of running column numbers, and one row per further title. Widths
        /// are percentages: 20 for the title column, and 80 divided by the larger half's column
        /// count for each column.
        /// </summary>
        private string BuildTableHalf(ArrayList columns, ColumnHalf half, string[] rowTitles, string[,] cells = null, bool withNewLines = false)
        {
            string result;
            if (rowTitles.Length == 0)
            {
                result = string.Empty;
            }
            else
            {
                // k is the first half's size and v the larger half's, so with an odd count the
                // second half gets the extra column. For example, 13 columns split 6 and 7, v = 7,
                // and columnWidth = 80 / 7 = 11 by integer division.
                int k = columns.Count / 2;
                int v = Math.Max(k, checked(columns.Count - k));
                int tableWidth = 100;
                int firstWidth = 20;
                int columnWidth = 80 / v;
                int start = default;
                int count = default;
                switch (half)
                {
                    case ColumnHalf.All:
                        {
                            start = 0;
                            count = columns.Count;
                            break;
                        }

                    case ColumnHalf.First:
                        {
                            start = 0;
                            count = k;
                            // When the first half is one column short, the table is narrowed by
                            // one column's share, 0.8 / v of its width (the decimal built here is
                            // 0.8). The title and column widths are scaled up by the same factor,
                            // so each column stays as wide as in the second half. For 13 columns,
                            // c = 1 - 0.8 / 7 ≈ 0.8857, which gives table 89, title 23 and columns
                            // 12.
                            if (k != checked(columns.Count - k))
                            {
                                double c = 1d - Convert.ToDouble(decimal.Divide(new decimal(8, 0, 0, false, (byte)1), v));
                                tableWidth = checked((int)Math.Round(100d * c));
                                firstWidth = checked((int)Math.Round(firstWidth / c));
                                columnWidth = checked((int)Math.Round(columnWidth / c));
                            }

                            break;
                        }

                    case ColumnHalf.Second:
                        {
                            // The second half starts at k and takes the remainder, which is the
                            // larger share when the count is odd.
                            start = k;
                            count = checked(columns.Count - k);
                            break;
                        }
                }

                var halfColumns = columns.GetRange(start, count);
                var html = new System.Text.StringBuilder();
                // The table width goes into the opening fragment, and each header cell below gets
                // its percentage width.
                html.Append(StringTable.Evs() + Conversions.ToString(tableWidth) + StringTable.EvT());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                html.Append(StringTable.Evf());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                html.Append(StringTable.Evt() + Conversions.ToString(firstWidth) + StringTable.EvU() + rowTitles[0] + StringTable.BoV());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                foreach (var column in halfColumns)
                {
                    html.Append(StringTable.Evu() + Conversions.ToString(columnWidth) + StringTable.EvV() + Conversions.ToString(column) + StringTable.BoV());
                    if (withNewLines)
                        html.Append(Environment.NewLine);
                }

                html.Append(StringTable.BoY());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                html.Append(StringTable.Evf());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                html.Append(StringTable.Evv());
                foreach (var column in halfColumns)
                {
                    string month = Conversions.ToString(column);
                    // Columns are numbered 2 plus their position in the full list, so the second
                    // half continues the first half's numbering. With 13 columns, the second
                    // half's first column sits at index 6 and shows 8. IndexOf returns the
                    // position of the first equal label.
                    html.Append(StringTable.Cau() + Conversions.ToString(checked(2 + columns.IndexOf(month))) + StringTable.BoV());
                    if (withNewLines)
                        html.Append(Environment.NewLine);
                }

                html.Append(StringTable.BoY());
                if (withNewLines)
                    html.Append(Environment.NewLine);
                {
                    var lastRow = rowTitles.Length - 1;
                    // Title 0 is already in the header, so body rows start at 1, and cells row ki
                    // - 1 belongs to title ki.
                    for (int ki = 1; ki <= lastRow; ki += 1)
                    {
                        html.Append(StringTable.BoU());
                        if (withNewLines)
                            html.Append(Environment.NewLine);
                        html.Append(StringTable.BPC() + rowTitles[ki] + StringTable.BoV());
                        if (withNewLines)
                            html.Append(Environment.NewLine);
                        {
                            var columnCount = halfColumns.Count;
                            for (int j = 1; j <= columnCount; j += 1)
                            {
                                // Without cells, every body cell is emptyCell. With cells, the
                                // column index is offset by start, so cells must have as many
                                // columns as the full column list, not just this half.
                                if (cells is null)
                                {
                                    html.Append(emptyCell);
                                }
                                else
                                {
                                    html.Append(StringTable.EvW() + cells[ki - 1, checked(start + j - 1)] + StringTable.Evw());
                                }

                                if (withNewLines)
                                    html.Append(Environment.NewLine);
                            }
                        }

                        html.Append(StringTable.BoY());
                        if (withNewLines)
                            html.Append(Environment.NewLine);
                    }
                }

                html.Append(tableEnd);
                if (withNewLines)
                    html.Append(Environment.NewLine);
                result = html.ToString();
            }

            return result;
        }

        /// <summary>
        /// All covers the whole column list; BuildTable itself uses only First and Second.
        /// </summary>
        private enum ColumnHalf
        {
            All = 0,
            Second = 2,
            First = 1
        }

        /// <summary>
        /// Builds the column labels: an optional lead label, then thirteen months starting at the
        /// first ai() date. When withQuarters is true, a quarter label is inserted after each month
        /// numbered 3, 6, 9 or 12. Thirteen consecutive months contain four or five such months, so
        /// with both options there are 18 or 19 columns.
        /// </summary>
        private ArrayList GetMonthColumns(bool withLeadColumn, bool withQuarters)
        {
            var startDate = ai().A[0].h;
            var months = new ArrayList();
            if (withLeadColumn)
                months.Add(StringTable.EvX());
            int i = 0;
            do
            {
                var monthDate = startDate.AddMonths(i);
                months.Add(monthDate.ToString(StringTable.Evx()));
                if (withQuarters && monthDate.Month % 3 == 0)
                {
                    // The quarter number is month / 3, so June gives 2. The label joins it with
                    // the EvY fragment and the date formatted by Evy.
                    months.Add((monthDate.Month / 3).ToString() + StringTable.EvY() + monthDate.ToString(StringTable.Evy()));
                }

                i = checked(i + 1);
            }
            while (i <= 12);
            return months;
        }

        /// <summary>
        /// Returns EvZ when base.Category().c for the given key is zero or positive, and Evz when
        /// it is negative. A NaN fails the comparison and also yields Evz. Both fragments are
        /// fetched because IIf evaluates both arguments.
        /// </summary>
        internal string Sku(string companyName)
        {
            return Conversions.ToString(Interaction.IIf(base.Category().c(companyName) >= 0d, StringTable.EvZ(), StringTable.Evz()));
        }
    }
}
