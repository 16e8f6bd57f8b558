/*
 * Fills report placeholders with text, HTML table fragments and chart images drawn from one set of
 * period records. A caller passes a key. Sku returns a single scalar value, while the other render
 * methods take the part of the key after its first dot and use it to pick a block. Periods load
 * lazily through Name(), and GetColumnMap and Category build on them, so the first call of any of
 * these fixes the cached data for the object's lifetime. Tables come either from BuildColumnValues
 * through AppendSections or from Portfolio value tables through AppendSeries, and chart images are
 * added only when selectionState is SearchMode.Partial.
 */
using System;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Collections;
using AmaCore;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Reports;
using Reporting2;

namespace App.Reporting2
{
    /// <summary>
    /// A report section exposed to COM that resolves keyed placeholders. Every keyed block renderer
    /// except Sku returns an empty string when the portfolio holds no snapshots, so a caller can
    /// insert its result without checking first.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ReportControl : ReportBase
    {
        /// <summary>
        /// The record set chosen at construction; Guid.Empty makes Name() load by ownerId instead.
        /// </summary>
        private Guid recordSetId;
        /// <summary>
        /// Cached result of GetColumnMap; it is null until the first call.
        /// </summary>
        private RecordSet3 recordSet;
        /// <summary>
        /// Cached period rows that every other data source in this class is built from; they are
        /// null until Name() first runs.
        /// </summary>
        private PeriodDataSet periods;
        /// <summary>
        /// Cached Portfolio built over the periods; it is null until Category() first runs.
        /// </summary>
        private Portfolio portfolio;
        protected const string NotImplementedMarkup = "<b>НЕ РЕАЛИЗОВАНО</b>";
        
        /// <summary>
        /// Loads the period rows once and then reuses them. With a non-empty recordSetId they come
        /// from TableRepository.LoadRecords, otherwise from LoadRecordsAlternate keyed by the base
        /// class's ownerId.
        /// </summary>
        protected PeriodDataSet Name()
        {
        	if(this.periods == null)
        		this.periods = this.recordSetId != Guid.Empty ? TableRepository.LoadRecords(this.recordSetId) : TableRepository.LoadRecordsAlternate(this.ownerId);
             
            return this.periods;
        }
        
        /// <summary>
        /// Loads the record set named by the first period row's RecordSetId, so at least one period
        /// must exist; the load happens on the first call only.
        /// </summary>
        protected RecordSet3 GetColumnMap()
        {
            if (this.recordSet == null)
            	this.recordSet = RecordRepository3.LoadRecordByKey(this.Name().Periods[0].RecordSetId);

            return this.recordSet;
        }
        
        /// <summary>
        /// Wraps the cached periods in a Portfolio on first use; every snapshot count, last value
        /// and year-to-date figure below is read from this one instance.
        /// </summary>
        protected Portfolio Category()
        {
            if (this.portfolio == null)     
                this.portfolio = new Portfolio(this.Name());

            return this.portfolio;
        }		
        
        /// <summary>
        /// Passes false, DateTime.MinValue and false to the base constructor for its remaining
        /// arguments, and keeps recordSetId for the lazy load in Name().
        /// </summary>
        public ReportControl(Guid ownerId, Guid documentId, Guid sectionId, Guid userId, Guid templateId, Guid recordSetId) : base(ownerId, documentId, sectionId, userId, templateId, false, DateTime.MinValue, false)
        {
        	this.recordSetId = Guid.Empty;
        	this.recordSetId = recordSetId;
        }
        
        /// <summary>
        /// Maps the whole upper-cased key to one scalar string: a record title, a long-format date,
        /// a date formatted with StringTable.LQ(), or a last or year-to-date portfolio value.
        /// Unknown keys return an empty string. Unlike the block renderers, this method does not
        /// split the key at a dot and does not check the snapshot count.
        /// </summary>
        protected string Sku(string key)
        {
            string returnString = string.Empty;
            // Both the hash and the exact comparison below use this upper-cased form of the key.
            string _val = key.ToUpper();
           
            // The hash only narrows the choice. Each case also compares the string exactly, so a
            // different key with the same hash falls through and the result stays empty.
            switch (FnvHasher.Hash(_val))
            {
                case 114800893U:
                    if (Operators.CompareString(_val, StringTable.dWB(), false) == 0)
                        returnString = this.GetColumnMap().Records[0].Title;
                    break;
                case 691278882U:
                    if (Operators.CompareString(_val, StringTable.dWb(), false) == 0)
                    {
                        // When the field named by StringTable.Cmf() is null in the first record,
                        // the method returns an empty string instead of formatting a date.
                        if (this.GetColumnMap().Records[0].IsNull(StringTable.Cmf()))
                            break;

                        returnString = CommonHelpers.FormatDate(this.GetColumnMap().Records[0].SubTitle, CommonHelpers.DateMode.Long);
                    }
                    break;
                case 1381713183U:
                    if (Operators.CompareString(_val, StringTable.dWe(), false) == 0)
                    	returnString = this.Category().LastValue(StringTable.bOX()).ToString();
                    break;
                case 1807404005U:
                    if (Operators.CompareString(_val, StringTable.dWC(), false) == 0)
                        returnString = this.Category().FirstDate().ToString(StringTable.LQ());
                    break;
                case 1826530913U:
                    if (Operators.CompareString(_val, StringTable.dWG(), false) == 0)
                        returnString = this.Category().YearToDateValue(StringTable.bON()).ToString();
                    break;
                case 1850624390U:
                    if (Operators.CompareString(_val, StringTable.dWF(), false) == 0)
                        returnString = this.Category().YearToDateValue(StringTable.bOm()).ToString();
                    break;
                case 2036792066U:
                    if (Operators.CompareString(_val, StringTable.dWd(), false) == 0)
                        returnString = this.Category().LastValue(StringTable.bOe()).ToString();
                    break;
                case 2039419308U:
                    if (Operators.CompareString(_val, StringTable.dWE(), false) == 0)
                        returnString = this.Category().LastValue(StringTable.bOF()).ToString();
                    break;
                case 3436012665U:
                    if (Operators.CompareString(_val, StringTable.dWf(), false) == 0)
                        returnString = this.Category().YearToDateValue(StringTable.bOn()).ToString();
                    break;
                case 3676648157U:
                    if (Operators.CompareString(_val, StringTable.dWD(), false) == 0)
                        returnString = this.Category().LastValue(StringTable.bOb()).ToString();
                    break;
                case 4036248613U:
                    if (Operators.CompareString(_val, StringTable.dWc(), false) == 0)
                        returnString = this.Category().LastDate().ToString(StringTable.LQ());
                    break;
                case 4249947814U:
                    if (Operators.CompareString(_val, StringTable.dWg(), false) == 0)
                        returnString = this.Category().YearToDateValue(StringTable.bOM()).ToString();
                    break;
                default:
                    break;
            }
            return returnString;
        }

        /// <summary>
        /// Renders one series block. The segment after the first dot of the upper-cased key picks a
        /// portfolio series and a chart name, and AppendSeries writes its table and, in partial
        /// mode, its chart. A key with no dot throws when the split result is indexed; a segment
        /// that matches nothing yields an empty string.
        /// </summary>
        protected string Name(string key)
        {
            // With no snapshots there is nothing to put in a table, so the method returns before
            // it even parses the key.
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;

            StringBuilder stringBuilder = new StringBuilder();
            // Example: a key of prefix.name yields NAME, and a.b.c yields B.
            string _val = key.ToUpper().Split('.')[1];
            switch (FnvHasher.Hash(_val))
            {
                case 1446703634U:
                    if (Operators.CompareString(_val, StringTable.dWL(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOJ(), StringTable.dWT(), false, false, false, false);
                    break;
                case 1463481253U:
                    if (Operators.CompareString(_val, StringTable.dWk(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOi(), StringTable.dWs(), false, false, false, false);
                    break;
                case 1480258872U:
                    if (Operators.CompareString(_val, StringTable.dWK(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOh(), StringTable.dWS(), false, false, false, false);
                    break;
                case 1497036491U:
                    if (Operators.CompareString(_val, StringTable.dWj(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOH(), StringTable.dWr(), false, false, false, false);
                    break;
                case 1513814110U:
                    if (Operators.CompareString(_val, StringTable.dWJ(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOg(), StringTable.dWR(), false, false, false, false);
                    break;
                case 1530591729U:
                    if (Operators.CompareString(_val, StringTable.dWi(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOF(), StringTable.dWq(), false, false, false, false);
                    break;
                case 1547369348U:
                    if (Operators.CompareString(_val, StringTable.dWI(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOc(), StringTable.dWQ(), false, false, false, false);
                    break;
                case 1564146967U:
                    if (Operators.CompareString(_val, StringTable.dWh(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOC(), StringTable.dWp(), false, false, false, false);
                    break;
                case 1580924586U:
                    if (Operators.CompareString(_val, StringTable.dWH(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOB(), StringTable.dWP(), false, false, false, false);
                    break;
                case 4007577928U:
                    if (Operators.CompareString(_val, StringTable.dWm(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOl(), StringTable.dWu(), false, false, false, false);
                    break;
                case 4024355547U:
                    if (Operators.CompareString(_val, StringTable.dWN(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOM(), StringTable.dWV(), false, false, false, false);
                    break;
                case 4041133166U:
                    if (Operators.CompareString(_val, StringTable.dWl(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOk(), StringTable.dWt(), false, false, false, false);
                    break;
                case 4057910785U:
                    if (Operators.CompareString(_val, StringTable.dWM(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOL(), StringTable.dWU(), false, false, false, false);
                    break;
                case 4074688404U:
                    if (Operators.CompareString(_val, StringTable.dWo(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOP(), StringTable.dWw(), false, false, false, false);
                    break;
                case 4108243642U:
                    if (Operators.CompareString(_val, StringTable.dWn(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOO(), StringTable.dWv(), false, false, false, false);
                    break;
                case 4125021261U:
                    // Only this case sets tableFlag2 and chartFlag; every other case in this
                    // switch passes all four flags as false.
                    if (Operators.CompareString(_val, StringTable.dWO(), false) == 0)
                        this.AppendSeries(ref stringBuilder, StringTable.bOo(), StringTable.dWW(), false, true, true, false);
                    break;
                default:
                    break;
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Follows the same pattern as Name(string) but uses an if/else chain instead of a hash
        /// switch; each of the four matches passes chartFlag as true.
        /// </summary>
        protected string RenderLegend(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            if (Operators.CompareString(_val, StringTable.dWX(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOp(), StringTable.dWZ(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dWx(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOQ(), StringTable.dWz(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dWY(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOq(), StringTable.dwA(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dWy(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOR(), StringTable.dwa(), false, false, true, false);
            return stringBuilder.ToString();
        }

        /// <summary>
        /// A four-way variant of the same series renderer. The third match sets tableFlag and
        /// chartFlag2 instead of chartFlag, which gives it a different table and chart mode from
        /// its neighbours.
        /// </summary>
        protected string Category(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            if (Operators.CompareString(_val, StringTable.dwB(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOr(), StringTable.dwD(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dwb(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOS(), StringTable.dwd(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dwC(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOs(), StringTable.dwE(), true, false, false, true);
            else if (Operators.CompareString(_val, StringTable.dwc(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOT(), StringTable.dwe(), false, false, true, false);
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Both matches render with tableFlag and chartFlag2 set; any other segment gives an empty
        /// string.
        /// </summary>
        protected string RenderTotals(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            if (Operators.CompareString(_val, StringTable.dwF(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOt(), StringTable.dwG(), true, false, false, true);
            else if (Operators.CompareString(_val, StringTable.dwf(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOU(), StringTable.dwg(), true, false, false, true);
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Has three matches: the first two set chartFlag, and the third leaves all four flags
        /// false.
        /// </summary>
        protected string RenderAxisBlock(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            if (Operators.CompareString(_val, StringTable.dwH(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOu(), StringTable.dwi(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dwh(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOV(), StringTable.dwJ(), false, false, true, false);
            else if (Operators.CompareString(_val, StringTable.dwI(), false) == 0)
                this.AppendSeries(ref stringBuilder, StringTable.bOv(), StringTable.dwj(), false, false, false, false);
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Builds period tables. A header row of period dates comes from BuildColumnValues with the
        /// StringTable.CachedString16441() column, then AppendSections adds one section per
        /// title/column pair, and everything is wrapped between tableStart and tableEnd.
        /// </summary>
        protected string RenderDetailBlock(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;

            string tableStart = StringTable.bnt();
            string tableEnd = StringTable.BoZ();
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            // This variant adds a caption and a further fragment before the table. Because
            // asPercent is true with the StringTable.Cdq() total column, each value is shown with
            // its share of TotalDocuments.
            if (Operators.CompareString(_val, StringTable.dwK(), false) == 0)
            {
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.dwM(), false, StringTable.dwm());
                string caption = StringTable.dwN();
                stringBuilder.Append(caption);
                stringBuilder.Append(StringTable.dwn());
                stringBuilder.Append(tableStart);
                // The final pair names the total column itself, so BuildColumnValues shows
                // TotalDocuments at 100 percent in that row.
                this.AppendSections(ref stringBuilder, ref header, StringTable.dwo(), true, StringTable.Cdq(),
                    StringTable.dwO(), StringTable.Cdl(),
                    StringTable.aLL(), StringTable.CdH(),
                    StringTable.BGk(), StringTable.CdJ(),
                    StringTable.dwP(), StringTable.Cdj(),
                    StringTable.dwp(), StringTable.CdK(),
                    StringTable.BGM(), StringTable.Cdk(),
                    StringTable.dwQ(), StringTable.Cdp(),
                    StringTable.Bfk(), StringTable.CdM(),
                    StringTable.dHN(), StringTable.Cdm(),
                    StringTable.atJ(), StringTable.CdN(),
                    StringTable.dwq(), StringTable.CdO(),
                    StringTable.atH(), StringTable.Cdo(),
                    StringTable.BGP(), StringTable.CdP(),
                    StringTable.dwR(), StringTable.Cdq());
                stringBuilder.Append(tableEnd);
            }
            else if (Operators.CompareString(_val, StringTable.dwk(), false) == 0)
            {
                // This variant has no caption, and asPercent is false, so the total column
                // argument does not affect the values.
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.dwr(), false, StringTable.dwm());
                stringBuilder.Append(tableStart);
                this.AppendSections(ref stringBuilder, ref header, StringTable.BAy(), false, StringTable.dwm(),
                    StringTable.dwS(), StringTable.Cdu(),
                    StringTable.dws(), StringTable.dwT(),
                    StringTable.dwt(), StringTable.CEB());
                stringBuilder.Append(tableEnd);
            }
            else if (Operators.CompareString(_val, StringTable.dwL(), false) == 0)
            {
                // This variant adds a leading fragment before the table; the values are shown as
                // absolute numbers, not percentages.
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.BDr(), false, StringTable.dwm());
                stringBuilder.Append(StringTable.dwU());
                stringBuilder.Append(tableStart);
                this.AppendSections(ref stringBuilder, ref header, StringTable.BAy(), false, StringTable.dwm(),
                    StringTable.dwu(), StringTable.Cdu(),
                    StringTable.dwV(), StringTable.Cdr(),
                    StringTable.BGR(), StringTable.CdS(),
                    StringTable.BGr(), StringTable.Cds(),
                    StringTable.BGS(), StringTable.CdT(),
                    StringTable.BGs(), StringTable.Cdt(),
                    StringTable.dwv(), StringTable.CdU(),
                    StringTable.dwW(), StringTable.CdX(),
                    StringTable.dww(), StringTable.CEA(),
                    StringTable.BGw(), StringTable.CdY(),
                    StringTable.BGU(), StringTable.Cdx(),
                    StringTable.dwX(), StringTable.CEB());
                stringBuilder.Append(tableEnd);
            }
            else if (Operators.CompareString(_val, StringTable.dwl(), false) == 0)
            {
                // Percentages here are taken against Total because totalColumn is
                // StringTable.dwm(). The last pair names that same column, so its row shows Total
                // at 100 percent.
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.dwx(), false, StringTable.dwm());
                stringBuilder.Append(tableStart);
                this.AppendSections(ref stringBuilder, ref header, StringTable.dwo(), true, StringTable.dwm(),
                    StringTable.dwY(), StringTable.CdJ(),
                    StringTable.dwy(), StringTable.CdI(),
                    StringTable.dwZ(), StringTable.Cdi(),
                    StringTable.dwz(), StringTable.dwm());
                stringBuilder.Append(tableEnd);
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Offers six variants that mix a property table, the portfolio's own report, period tables
        /// and series blocks; a segment that matches none of them gives an empty string.
        /// </summary>
        protected string RenderChartBlock(string key)
        {
            if (this.Category().SnapshotCount() == 0)
                return string.Empty;

            string tableStart = StringTable.bnt();
            string tableEnd = StringTable.BoZ();
            StringBuilder stringBuilder = new StringBuilder();
            string _val = key.ToUpper().Split('.')[1];
            if (Operators.CompareString(_val, StringTable.dXA(), false) == 0)
            {
                stringBuilder.Append(tableStart);
                stringBuilder.Append(StringTable.dXD());
                // The BuildPropertyReport output sits inside its own table, ahead of the optional
                // debtor chart.
                stringBuilder.Append(this.BuildPropertyReport(true, true));
                stringBuilder.Append(StringTable.BoZ());
                // The debtor balance chart is built only in partial selection mode.
                if (this.selectionState == ReportBase.SearchMode.Partial)
                {
                    NamedValueCollection balances = new NamedValueCollection();
                    // A null code becomes an empty name and a null balance becomes 0.0, so each
                    // debtor row still adds one entry to the chart data.
                    DebtorsDataSet debtors = OrderDataAccess.FetchByIdWithFlag(this.ownerId, false);
                    foreach (DebtorsDataSet.DebtorsRow debtor in debtors.Debtors)
                    {
                        string code = string.Empty;
                        double balance = 0.0;
                        if (!debtor.IsCodeNull())
                            code = debtor.Code;
                        if (!debtor.IsBalanceNull())
                            balance = debtor.Balance;
                        balances.AddNamed(code, balance);
                    }
                    // A chart needs at least two points; with fewer, the block ends after the
                    // property table. This image is placed at 640 by 240, half the height used by
                    // the other charts.
                    if (balances.Count >= 2)
                        stringBuilder.Append(this.RenderItemsRow(ReportWriter.SaveChartImage(StringTable.d(), balances, this.GetOutputFolder(), StringTable.dXd(), false, false, true, false, false), 640, 240));
                }
            }
            else if (Operators.CompareString(_val, StringTable.dXa(), false) == 0)
            {
                // Appends the text of Portfolio.BuildReport for the owner, with no table wrapper
                // around it.
                stringBuilder.Append(this.Category().BuildReport(this.ownerId).ToString());
            }
            else if (Operators.CompareString(_val, StringTable.dXB(), false) == 0)
            {
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.BDr(), false, StringTable.dwm());
                stringBuilder.Append(tableStart);
                // The last pair uses StringTable.dXf(), which BuildColumnValues turns into the sum
                // of each period's outcome fields.
                this.AppendSections(ref stringBuilder, ref header, StringTable.BAy(), false, StringTable.dwm(),
                    StringTable.dXE(), StringTable.CdV(),
                    StringTable.dXe(), StringTable.Cdw(),
                    StringTable.dXF(), StringTable.Cdx(),
                    StringTable.BGw(), StringTable.CdY(),
                    StringTable.BGX(), StringTable.Cdy(),
                    StringTable.BGv(), StringTable.Cdz(),
                    StringTable.dwz(), StringTable.dXf());
                stringBuilder.Append(tableEnd);
            }
            else if (Operators.CompareString(_val, StringTable.dXb(), false) == 0)
            {
                // Renders a series with tableFlag and chartFlag2, like the RenderTotals cases.
                this.AppendSeries(ref stringBuilder, StringTable.bOW(), StringTable.dXG(), true, false, false, true);
            }
            else if (Operators.CompareString(_val, StringTable.dXC(), false) == 0)
            {
                // Renders a single series plus one more row: BGw against CdY, then dwz against
                // StringTable.dXg(), which BuildColumnValues reads as each period's Answered
                // value.
                ArrayList header = this.BuildColumnValues(StringTable.CachedString16441(), StringTable.BDr(), false, StringTable.dwm());
                stringBuilder.Append(tableStart);
                this.AppendSections(ref stringBuilder, ref header, StringTable.BAy(), false, StringTable.dwm(),
                    StringTable.BGw(), StringTable.CdY(),
                    StringTable.dwz(), StringTable.dXg());
                stringBuilder.Append(tableEnd);
            }
            else if (Operators.CompareString(_val, StringTable.dXc(), false) == 0)
            {
                this.AppendSeries(ref stringBuilder, StringTable.bOw(), StringTable.dXH(), true, false, false, true);
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Returns null, not an empty string, outside partial mode. Otherwise it charts three
        /// year-to-date portfolio values, together with the first record's title, as a Bracket at
        /// 640 by 480; this needs at least one period because of GetColumnMap.
        /// </summary>
        protected string Supplier()
        {
            if (this.selectionState != ReportBase.SearchMode.Partial)
                return null;

            StringBuilder stringBuilder = new StringBuilder();
            Bracket bracket = new Bracket(this.Category().YearToDateValue(StringTable.bOM()), this.Category().YearToDateValue(StringTable.bOn()), this.Category().YearToDateValue(StringTable.bON()), this.GetColumnMap().Records[0].Title);
            stringBuilder.Append(this.RenderItemsRow(ReportWriter.SaveChartImage(StringTable.d(), bracket, this.GetOutputFolder(), StringTable.dXh(), false, false, false, true, true), 640, 480));
            return stringBuilder.ToString();
        }
        
        /// <summary>
        /// Adds nothing outside partial mode or when the series has fewer than two points, so a
        /// report with one period gets a table but no chart. The two flags are forwarded to
        /// ReportWriter.SaveChartImage, and the saved image is placed at 640 by 480.
        /// </summary>
        protected void AppendChartImage(StringBuilder builder, string chartName, DatedValueCollection values, bool chartFlag = false, bool chartFlag2 = false)
        {
            if (this.selectionState != ReportBase.SearchMode.Partial)
                return;
            if (values.Count < 2)
                return;

            builder.Append(this.RenderItemsRow(ReportWriter.SaveChartImage(StringTable.d(), values, this.GetOutputFolder(), StringTable.Ks(), chartFlag, chartFlag2, false, true, false), 640, 480));
        }

        /// <summary>
        /// Reads one portfolio series by key, writes it as a table, then hands the same values to
        /// AppendChartImage, so any chart comes after its table in the output.
        /// </summary>
        private void AppendSeries(ref StringBuilder builder, string seriesKey, string chartName, bool tableFlag, bool tableFlag2, bool chartFlag, bool chartFlag2)
        {
            DatedValueCollection values = this.Category().ValueTable(seriesKey);
            ReportWriter.AppendTable(ref builder, values, tableFlag, tableFlag2);
            this.AppendChartImage(builder, chartName, values, chartFlag, chartFlag2);
        }

        /// <summary>
        /// Treats titlesAndColumns as title/column pairs. Each column gets its own
        /// BuildColumnValues rows, all sharing valueTitle, asPercent and totalColumn, and
        /// ReportWriter.AppendSection writes them under the title against the shared header.
        /// </summary>
        private void AppendSections(ref StringBuilder builder, ref ArrayList header, string valueTitle, bool asPercent, string totalColumn, params string[] titlesAndColumns)
        {
            // The i + 1 bound skips an unpaired trailing element: with 5 strings, only pairs 0-1
            // and 2-3 are rendered.
            for (int i = 0; i + 1 < titlesAndColumns.Length; i += 2)
            {
                string title = titlesAndColumns[i];
                ArrayList values = this.BuildColumnValues(titlesAndColumns[i + 1], valueTitle, asPercent, totalColumn);
                ReportWriter.AppendSection(title, ref builder, ref header, ref values);
            }
        }

        /// <summary>
        /// Builds table rows for one column across all periods, with six period cells per row and
        /// each row starting with a title cell. Passing StringTable.CachedString16441() as the
        /// column makes rows of period dates instead of values. With no periods, the method returns
        /// an empty list.
        /// </summary>
        public ArrayList BuildColumnValues(string column, string title = "Значение", bool asPercent = false, string totalColumn = "vsego")
        {
            ArrayList returnArray = new ArrayList();
            string row = StringTable.ao();
            double value = 0.0;
            int count = 0;
            // The first row starts with StringTable.dXI(); later rows start with StringTable.dXJ()
            // instead.
            row = StringTable.dXI() + title + StringTable.BoV();
            
            foreach (PeriodDataSet.PeriodRow period in this.Name().Periods)
            {
                ++count;
                // rowFull marks the sixth, twelfth and every later multiple-of-six period, where
                // the current row is closed and stored.
                bool rowFull = count%6 == 0;
                string rowEnd = StringTable.Cat();
                // In date mode, each cell is a date formatted with StringTable.Car() and the
                // row-end fragment is appended here directly, whereas value cells pass rowFull to
                // FormatValue instead.
                if (Operators.CompareString(column, StringTable.CachedString16441(), false) == 0)
                {
                    row += StringTable.Cay() + period.PeriodDate.ToString(StringTable.Car()) + StringTable.BoV();
                    if (rowFull)
                        row += rowEnd;
                }
                else
                {
                    // A few columns are computed from several period fields; for example, InWork 3
                    // and Extended 2 give 5 for the StringTable.dwT() column.
                    if (Operators.CompareString(column, StringTable.dXi(), false) == 0)
                        value = period.Received;
                    else if (Operators.CompareString(column, StringTable.dwT(), false) == 0)
                        value = period.InWork + period.Extended;
                    else if (Operators.CompareString(column, StringTable.dXg(), false) == 0)
                    {
                        value = period.Answered;
                        if (Double.IsNaN(value) || Double.IsInfinity(value))
                            value = 0.0;
                    }
                    else if (Operators.CompareString(column, StringTable.dXf(), false) == 0)
                    {
                        // Sums every outcome field of the period; if any part is NaN, the whole
                        // value falls back to 0.
                        value = period.Rejected + period.Forwarded + period.Explained + period.Answered + period.Returned + (period.Supported + period.PartlySupported) + period.Other;
                        if (Double.IsNaN(value) || Double.IsInfinity(value))
                            value = 0.0;
                    }
                    else
                    {
                        // The two total columns read as 0 here; their real value is filled in
                        // below only when asPercent is set, so without it they stay 0.
                        if (Operators.CompareString(column, StringTable.dwm(), false) == 0 || Operators.CompareString(column, StringTable.Cdq(), false) == 0)
                            value = 0.0;
                        else
                        {
                            // Any other column is read by name from the period row and converted
                            // with VB conversion rules; NaN or infinity is then replaced by 0, and
                            // the result is rounded to two decimals.
                            value = Conversions.ToDouble(period[column]);
                        }
                            
                        if (Double.IsNaN(value) || Double.IsInfinity(value))
                            value = 0.0;

                        value = Math.Round(value, 2);
                    }
                    // With asPercent, each value is shown with its share of the chosen total;
                    // without it, FormatValue gets -1.0 in place of a percent.
                    if (asPercent)
                    {
                        double total = 0.0;
                        // A totalColumn other than the two known ones leaves total at 0, so the
                        // division gives infinity or NaN and the percent falls back to 0.
                        if (Operators.CompareString(totalColumn, StringTable.dwm(), false) == 0)
                            total = period.Total;
                        else if (Operators.CompareString(totalColumn, StringTable.Cdq(), false) == 0)
                            total = period.TotalDocuments;
                        // Example: a value of 25 against a total of 200 gives 12.5, and 1 against
                        // 3 gives 33.333…, rounded to 33.33.
                        double percent = 100.0 * value / total;
                        if (Double.IsNaN(percent) || Double.IsInfinity(percent))
                            percent = 0.0;
                        percent = Math.Round(percent, 2);
                        // A total column shows its own total at 100 percent, replacing the 0 read
                        // above.
                        if (Operators.CompareString(column, StringTable.dwm(), false) == 0 || Operators.CompareString(column, StringTable.Cdq(), false) == 0)
                        {
                            percent = 100.0;
                            value = total;
                        }
                        row += ReportWriter.FormatValue(value, rowFull, percent);
                    }
                    else
                        row += ReportWriter.FormatValue(value, rowFull, -1.0);
                }
                if (rowFull)
                {
                    returnArray.Add(row);
                    // The full row is stored and a new row is started with a fresh title cell.
                    row = StringTable.dXJ() + title + StringTable.BoV();
                }
            }
            
            // Closes a short last row. Example: 8 periods give one full row of 6 and a last row of
            // 2 cells, and because a full row already exists, a filler carrying 6 - 2 = 4 is added
            // before the row end. With 4 periods there is no full row, so no filler is added.
            if (count%6 != 0)
            {
                if (returnArray.Count > 0)
                    row += StringTable.dXj() + Conversions.ToString(6 - count%6) + StringTable.CaT();
                row += StringTable.Cat();
                returnArray.Add(row);
            }
            return returnArray;
        }
    }
}
