/*
 * Builds two lazily created lookup tables of report-line descriptors keyed by ReportLine: one for
 * balance-sheet lines and one for profit-and-loss and reference lines. Each descriptor carries a
 * label from StringTable, a top-level section (its type), a subsection (its format) and a group,
 * which is the ReportLine of the total the line rolls up into. The private factory helpers fix the
 * type and format pairs, so each init method only supplies key, label and group. The public
 * accessors build a table on the first call and then return that same instance to every caller.
 */
using System.Collections.Generic;
using App.Resources;

namespace App.Storage
{
    /// <summary>
    /// Describes one report line as a plain mutable holder; the only instances built in this class
    /// are the ones stored in the two static tables.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ColumnDescriptor
    {
        /// <summary>
        /// Balance-sheet table, null until PrimaryDescriptors first runs init_balance_lines.
        /// </summary>
        private static Dictionary<ReportLine, ColumnDescriptor> _balance_lines;
        /// <summary>
        /// Profit-and-loss and reference table, null until SecondaryDescriptors first runs
        /// init_results_lines.
        /// </summary>
        private static Dictionary<ReportLine, ColumnDescriptor> _results_lines;
        
        /// <summary>
        /// The line this descriptor stands for; in both tables it equals the dictionary key it is
        /// stored under.
        /// </summary>
        private ReportLine _key;
        /// <summary>
        /// Line whose total this line feeds into; it stays at the enum's default value when no
        /// group is passed to the constructor.
        /// </summary>
        private ReportLine _group;
        private string _label;
        /// <summary>
        /// Subsection within _type, for example NoncurrentAssets inside Assets.
        /// </summary>
        private BalanceSection _format;
        /// <summary>
        /// Top-level section, which is Assets, Liabilities or ProfitAndLossReport for every
        /// descriptor built in this class.
        /// </summary>
        private BalanceSection _type;

        /// <summary>
        /// Returns the balance table, building it on the first call; later calls return the same
        /// dictionary, so a change made through one caller's reference is seen by all callers.
        /// </summary>
        public static Dictionary<ReportLine, ColumnDescriptor> PrimaryDescriptors()
        {
            if (_balance_lines == null)
            {
                init_balance_lines();
            }
            return _balance_lines;
        }

        /// <summary>
        /// Same lazy pattern as PrimaryDescriptors, applied to the results table.
        /// </summary>
        public static Dictionary<ReportLine, ColumnDescriptor> SecondaryDescriptors()
        {
            if (_results_lines == null)
            {
                init_results_lines();
            }
            return _results_lines;
        }

        public ReportLine GetKey()
        {
            return _key;
        }

        public void SetKey(ReportLine value)
        {
            _key = value;
        }

        public ReportLine GetGroup()
        {
            return _group;
        }

        public void SetGroup(ReportLine value)
        {
            _group = value;
        }

        public string GetLabel()
        {
            return _label;
        }

        public void SetLabel(string value)
        {
            _label = value;
        }

        /// <summary>
        /// Hides object.GetType with new, so it returns the section only when called through a
        /// ColumnDescriptor reference; through an object reference the call still yields the
        /// System.Type.
        /// </summary>
        public new BalanceSection GetType()
        {
            return _type;
        }

        public void SetType(BalanceSection value)
        {
            _type = value;
        }

        public BalanceSection GetFormat()
        {
            return _format;
        }

        public void SetFormat(BalanceSection value)
        {
            this._format = value;
        }

        /// <summary>
        /// Leaves the group at its default value; this overload is used for lines with no parent
        /// total, such as the balance totals Line1600 and Line1700.
        /// </summary>
        public ColumnDescriptor(ReportLine key, string label, BalanceSection type, BalanceSection format)
        {
            this.SetKey(key);
            this.SetLabel(label);
            this.SetType(type);
            this.SetFormat(format);
        }

        /// <summary>
        /// Chains to the four-argument constructor, then records the parent total line.
        /// </summary>
        public ColumnDescriptor(ReportLine key, string label, BalanceSection type, BalanceSection format, ReportLine group) : this(key, label, type, format)
        {
            this.SetGroup(group);
        }

        /// <summary>
        /// Factory for noncurrent-asset lines, with type Assets and format NoncurrentAssets; the
        /// group defaults to the section total Line1100, though init_balance_lines always passes it
        /// explicitly. The next four helpers follow the same pattern, each defaulting to its own
        /// section total.
        /// </summary>
        private static ColumnDescriptor noncurrent_assets_line(ReportLine key, string label, ReportLine group = ReportLine.Line1100)
        {
            return new ColumnDescriptor(key, label, BalanceSection.Assets, BalanceSection.NoncurrentAssets, group);
        }

        private static ColumnDescriptor current_assets_line(ReportLine key, string label, ReportLine group = ReportLine.Line1200)
        {
            return new ColumnDescriptor(key, label, BalanceSection.Assets, BalanceSection.CurrentAssets, group);
        }

        private static ColumnDescriptor equity_line(ReportLine key, string label, ReportLine group = ReportLine.Line1300)
        {
            return new ColumnDescriptor(key, label, BalanceSection.Liabilities, BalanceSection.EquityAndReserves, group);
        }

        private static ColumnDescriptor long_term_line(ReportLine key, string label, ReportLine group = ReportLine.Line1400)
        {
            return new ColumnDescriptor(key, label, BalanceSection.Liabilities, BalanceSection.LongTermLiabilities, group);
        }

        private static ColumnDescriptor short_term_line(ReportLine key, string label, ReportLine group = ReportLine.Line1500)
        {
            return new ColumnDescriptor(key, label, BalanceSection.Liabilities, BalanceSection.ShortTermLiabilities, group);
        }

        /// <summary>
        /// Results-line factory without a group, so the descriptor's group stays at the enum
        /// default; the overload below sets one.
        /// </summary>
        private static ColumnDescriptor results_line(ReportLine key, string label)
        {
            return new ColumnDescriptor(key, label, BalanceSection.ProfitAndLossReport, BalanceSection.FinancialResults);
        }

        private static ColumnDescriptor results_line(ReportLine key, string label, ReportLine group)
        {
            return new ColumnDescriptor(key, label, BalanceSection.ProfitAndLossReport, BalanceSection.FinancialResults, group);
        }

        /// <summary>
        /// Reference lines share the ProfitAndLossReport type with results lines but use the
        /// Reference format; the overloads with and without a group mirror results_line.
        /// </summary>
        private static ColumnDescriptor reference_line(ReportLine key, string label)
        {
            return new ColumnDescriptor(key, label, BalanceSection.ProfitAndLossReport, BalanceSection.Reference);
        }

        private static ColumnDescriptor reference_line(ReportLine key, string label, ReportLine group)
        {
            return new ColumnDescriptor(key, label, BalanceSection.ProfitAndLossReport, BalanceSection.Reference, group);
        }

        /// <summary>
        /// Fills the balance table in child-before-total order: the detail lines of a section point
        /// at the section total, each section total points at a balance total, and the two balance
        /// totals have no group. For example, Line1110 groups into Line1100, which groups into
        /// Line1600.
        /// </summary>
        private static void init_balance_lines()
        {
            // The field is assigned before the entries are added; Dictionary.Add throws
            // ArgumentException on a repeated key, so each ReportLine may appear only once below.
            _balance_lines = new Dictionary<ReportLine, ColumnDescriptor>();
            _balance_lines.Add(ReportLine.Line1110, noncurrent_assets_line(ReportLine.Line1110, StringTable.aLL(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1120, noncurrent_assets_line(ReportLine.Line1120, StringTable.BGJ(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1130, noncurrent_assets_line(ReportLine.Line1130, StringTable.BGj(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1140, noncurrent_assets_line(ReportLine.Line1140, StringTable.BGK(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1150, noncurrent_assets_line(ReportLine.Line1150, StringTable.BGk(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1160, noncurrent_assets_line(ReportLine.Line1160, StringTable.BGL(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1170, noncurrent_assets_line(ReportLine.Line1170, StringTable.BGl(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1180, noncurrent_assets_line(ReportLine.Line1180, StringTable.BGM(), ReportLine.Line1100));
            _balance_lines.Add(ReportLine.Line1190, noncurrent_assets_line(ReportLine.Line1190, StringTable.BGm(), ReportLine.Line1100));
            // Section total for noncurrent assets; its group is the asset-side balance total
            // Line1600, not itself.
            _balance_lines.Add(ReportLine.Line1100, noncurrent_assets_line(ReportLine.Line1100, StringTable.BGN(), ReportLine.Line1600));
            _balance_lines.Add(ReportLine.Line1210, current_assets_line(ReportLine.Line1210, StringTable.Bfk(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1220, current_assets_line(ReportLine.Line1220, StringTable.BGn(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1230, current_assets_line(ReportLine.Line1230, StringTable.atJ(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1240, current_assets_line(ReportLine.Line1240, StringTable.BGO(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1250, current_assets_line(ReportLine.Line1250, StringTable.BGo(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1260, current_assets_line(ReportLine.Line1260, StringTable.BGP(), ReportLine.Line1200));
            _balance_lines.Add(ReportLine.Line1200, current_assets_line(ReportLine.Line1200, StringTable.BGp(), ReportLine.Line1600));
            // Asset-side balance total, built directly because no helper pairs Assets with
            // BalanceTotal; it has no group.
            _balance_lines.Add(ReportLine.Line1600, new ColumnDescriptor(ReportLine.Line1600, StringTable.BGQ(), BalanceSection.Assets, BalanceSection.BalanceTotal));
            _balance_lines.Add(ReportLine.Line1310, equity_line(ReportLine.Line1310, StringTable.BGq(), ReportLine.Line1300));
            _balance_lines.Add(ReportLine.Line1320, equity_line(ReportLine.Line1320, StringTable.BGR(), ReportLine.Line1300));
            _balance_lines.Add(ReportLine.Line1340, equity_line(ReportLine.Line1340, StringTable.BGr(), ReportLine.Line1300));
            _balance_lines.Add(ReportLine.Line1350, equity_line(ReportLine.Line1350, StringTable.BGS(), ReportLine.Line1300));
            _balance_lines.Add(ReportLine.Line1360, equity_line(ReportLine.Line1360, StringTable.BGs(), ReportLine.Line1300));
            _balance_lines.Add(ReportLine.Line1370, equity_line(ReportLine.Line1370, StringTable.BGT(), ReportLine.Line1300));
            // The equity total rolls up into the liability-side balance total Line1700, as do the
            // long-term and short-term totals below.
            _balance_lines.Add(ReportLine.Line1300, equity_line(ReportLine.Line1300, StringTable.BGt(), ReportLine.Line1700));
            _balance_lines.Add(ReportLine.Line1410, long_term_line(ReportLine.Line1410, StringTable.BGU(), ReportLine.Line1400));
            _balance_lines.Add(ReportLine.Line1420, long_term_line(ReportLine.Line1420, StringTable.BGu(), ReportLine.Line1400));
            _balance_lines.Add(ReportLine.Line1430, long_term_line(ReportLine.Line1430, StringTable.BGV(), ReportLine.Line1400));
            _balance_lines.Add(ReportLine.Line1450, long_term_line(ReportLine.Line1450, StringTable.BGv(), ReportLine.Line1400));
            _balance_lines.Add(ReportLine.Line1400, long_term_line(ReportLine.Line1400, StringTable.BGW(), ReportLine.Line1700));
            // Line1510 takes the same label call as Line1410, and Line1540 and Line1550 below
            // reuse the labels of Line1430 and Line1450; only key, format and group tell these
            // pairs apart.
            _balance_lines.Add(ReportLine.Line1510, short_term_line(ReportLine.Line1510, StringTable.BGU(), ReportLine.Line1500));
            _balance_lines.Add(ReportLine.Line1520, short_term_line(ReportLine.Line1520, StringTable.BGw(), ReportLine.Line1500));
            _balance_lines.Add(ReportLine.Line1530, short_term_line(ReportLine.Line1530, StringTable.BGX(), ReportLine.Line1500));
            _balance_lines.Add(ReportLine.Line1540, short_term_line(ReportLine.Line1540, StringTable.BGV(), ReportLine.Line1500));
            _balance_lines.Add(ReportLine.Line1550, short_term_line(ReportLine.Line1550, StringTable.BGv(), ReportLine.Line1500));
            _balance_lines.Add(ReportLine.Line1500, short_term_line(ReportLine.Line1500, StringTable.BGx(), ReportLine.Line1700));
            // Liability-side balance total, with the BalanceClosing format and the same label call
            // as Line1600; it has no group.
            _balance_lines.Add(ReportLine.Line1700, new ColumnDescriptor(ReportLine.Line1700, StringTable.BGQ(), BalanceSection.Liabilities, BalanceSection.BalanceClosing));
        }

        /// <summary>
        /// Fills the results table as a chain of totals: Line2110 and Line2120 feed Line2100, which
        /// feeds Line2200, then Line2300, Line2400 and finally Line2500, which has no group. Lines
        /// added without a group, such as Line2421, Line2900 and Line2910, keep the enum default.
        /// </summary>
        private static void init_results_lines()
        {
            _results_lines = new Dictionary<ReportLine, ColumnDescriptor>();
            _results_lines.Add(ReportLine.Line2110, results_line(ReportLine.Line2110, StringTable.BGY(), ReportLine.Line2100));
            _results_lines.Add(ReportLine.Line2120, results_line(ReportLine.Line2120, StringTable.BGy(), ReportLine.Line2100));
            _results_lines.Add(ReportLine.Line2100, results_line(ReportLine.Line2100, StringTable.BGZ(), ReportLine.Line2200));
            _results_lines.Add(ReportLine.Line2210, results_line(ReportLine.Line2210, StringTable.BGz(), ReportLine.Line2200));
            _results_lines.Add(ReportLine.Line2220, results_line(ReportLine.Line2220, StringTable.BgA(), ReportLine.Line2200));
            _results_lines.Add(ReportLine.Line2200, results_line(ReportLine.Line2200, StringTable.Bga(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2310, results_line(ReportLine.Line2310, StringTable.BgB(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2320, results_line(ReportLine.Line2320, StringTable.Bgb(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2330, results_line(ReportLine.Line2330, StringTable.BgC(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2340, results_line(ReportLine.Line2340, StringTable.Bgc(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2350, results_line(ReportLine.Line2350, StringTable.BgD(), ReportLine.Line2300));
            _results_lines.Add(ReportLine.Line2300, results_line(ReportLine.Line2300, StringTable.Bgd(), ReportLine.Line2400));
            _results_lines.Add(ReportLine.Line2410, results_line(ReportLine.Line2410, StringTable.BgE(), ReportLine.Line2400));
            // Added without a group, unlike its neighbours, so it has no parent total in this
            // table.
            _results_lines.Add(ReportLine.Line2421, results_line(ReportLine.Line2421, StringTable.Bge()));
            _results_lines.Add(ReportLine.Line2430, results_line(ReportLine.Line2430, StringTable.BgF(), ReportLine.Line2400));
            _results_lines.Add(ReportLine.Line2450, results_line(ReportLine.Line2450, StringTable.Bgf(), ReportLine.Line2400));
            _results_lines.Add(ReportLine.Line2460, results_line(ReportLine.Line2460, StringTable.XL(), ReportLine.Line2400));
            // Built with the constructor directly; it is a FinancialResults line like those above,
            // but its group, Line2500, is a Reference-format line.
            _results_lines.Add(ReportLine.Line2400, new ColumnDescriptor(ReportLine.Line2400, StringTable.BgG(), BalanceSection.ProfitAndLossReport, BalanceSection.FinancialResults, ReportLine.Line2500));
            // From here on lines use the Reference format; Line2510 and Line2520 group into
            // Line2500.
            _results_lines.Add(ReportLine.Line2510, reference_line(ReportLine.Line2510, StringTable.Bgg(), ReportLine.Line2500));
            _results_lines.Add(ReportLine.Line2520, reference_line(ReportLine.Line2520, StringTable.BgH(), ReportLine.Line2500));
            _results_lines.Add(ReportLine.Line2500, reference_line(ReportLine.Line2500, StringTable.Bgh()));
            _results_lines.Add(ReportLine.Line2900, reference_line(ReportLine.Line2900, StringTable.BgI()));
            _results_lines.Add(ReportLine.Line2910, reference_line(ReportLine.Line2910, StringTable.Bgi()));
        }
    }
}
