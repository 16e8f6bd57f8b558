/*
 * Builds a two-column table of numbers from a pair of data rows. The constructor stores both rows
 * and the source record and formats the period's start and end dates. Load then sets Code and
 * Title from the record, adds 60 rows through FillRows and looks up the debtor. Each row pairs a
 * caption, a line code and a key with values read by that key from the start row and from the end
 * row. Load must run before Rows or Debtor is read, since the constructor leaves Rows empty and
 * Debtor unset.
 */
#pragma warning disable
namespace Reporting2
{
    
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PeriodReport
    {
        
        /// <summary>
        /// GetValue casts this field and endRow to DataRow, and the constructor reads their B as a
        /// DateTime.
        /// </summary>
        private global::DataSync.z.eoq startRow;
        
        private global::DataSync.z.eoq endRow;
        
        /// <summary>
        /// The record supplies Code through d and the procedure identifier through a; Load reads
        /// both.
        /// </summary>
        private global::CreditorRegistry.RecordSet3.RecordRow source;
        
        private const string NumberFormat = "#,###,###,###,##0.##";
        
        /// <summary>
        /// Holds ReportRow objects in insertion order. Nothing clears the list, so each call to
        /// Load appends another 60 rows.
        /// </summary>
        public System.Collections.ArrayList Rows;
        
        /// <summary>
        /// The long-date text of start.B, set in the constructor.
        /// </summary>
        public string StartDateText;
        
        /// <summary>
        /// The long-date text of end.B, moved back one day when end.B falls on the first of a
        /// month.
        /// </summary>
        public string EndDateText;
        
        /// <summary>
        /// Set by Load to the first debtor row of the procedure found through source.a.
        /// </summary>
        public global::DataSync.DebtorTable.DebtorRow Debtor;
        
        /// <summary>
        /// Starts as nH() and is overwritten by source.d in Load.
        /// </summary>
        public string Code;
        
        /// <summary>
        /// Starts as CdG() and becomes Cdg() in Load, but only when the record's code differs from
        /// nH().
        /// </summary>
        public string Title;
        
        /// <summary>
        /// The constructor only stores values and formats dates; reading the rows and the debtor
        /// waits for Load.
        /// </summary>
        public PeriodReport(global::DataSync.z.eoq start, global::DataSync.z.eoq end, global::CreditorRegistry.RecordSet3.RecordRow record)
        {
            this.Rows = new System.Collections.ArrayList();
            this.Code = global::App.Resources.StringTable.nH();
            this.Title = global::App.Resources.StringTable.CdG();
            this.startRow = start;
            this.endRow = end;
            // report is just another reference to this object.
            global::Reporting2.PeriodReport report = this;
            System.DateTime date = start.B;
            report.StartDateText = date.ToLongDateString();
            System.DateTime endDate = end.B;
            date = end.B;
            // For example, an end date on the first of a month is shown as the last day of the
            // month before; any other day is shown as it is.
            if ((date.Day == 1))
            {
                // AddDays changes only the local copy endDate, so endRow itself is unchanged.
                endDate = endDate.AddDays(-1);
            }
            this.EndDateText = endDate.ToLongDateString();
            this.source = record;
        }
        
        public void Load()
        {
            this.Code = this.source.d;
            // This is an ordinal comparison; when the record's code equals nH(), Title keeps the
            // value it already had.
            if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(this.source.d, global::App.Resources.StringTable.nH(), false) != 0))
            {
                this.Title = global::App.Resources.StringTable.Cdg();
            }
            // Rows are added before the debtor lookup, so they stay in place if that lookup
            // throws.
            this.FillRows();
            // Both lookups are read by index 0, so this needs at least one procedure entry and one
            // debtor row for source.a.
            this.Debtor = global::DataAccess.DebtorRepository.LoadDebtorDefault(global::DataSync.ProcedureService.LoadByIdentifier(this.source.a).A[0].B).A[0];
        }
        
        /// <summary>
        /// Adds 60 rows in a fixed order, and that order is the order they have in Rows.
        /// </summary>
        private void FillRows()
        {
            // Each call reads the key from both rows. The line codes come in blocks: the detail
            // codes come first and the block's round code follows them, as 1100 follows 1110 to
            // 1190.
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.aLL(), 1110, global::App.Resources.StringTable.CdH()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGJ(), 1120, global::App.Resources.StringTable.Cdh()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGj(), 1130, global::App.Resources.StringTable.CdI()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGK(), 1140, global::App.Resources.StringTable.Cdi()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGk(), 1150, global::App.Resources.StringTable.CdJ()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGL(), 1160, global::App.Resources.StringTable.Cdj()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGl(), 1170, global::App.Resources.StringTable.CdK()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGM(), 1180, global::App.Resources.StringTable.Cdk()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGm(), 1190, global::App.Resources.StringTable.CdL()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGN(), 1100, global::App.Resources.StringTable.Cdl()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bfk(), 1210, global::App.Resources.StringTable.CdM()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGn(), 1220, global::App.Resources.StringTable.Cdm()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.atJ(), 1230, global::App.Resources.StringTable.CdN()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Cdn(), 1240, global::App.Resources.StringTable.CdO()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGo(), 1250, global::App.Resources.StringTable.Cdo()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGP(), 1260, global::App.Resources.StringTable.CdP()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGp(), 1200, global::App.Resources.StringTable.Cdp()));
            // 1600 and 1700 each stand alone between the blocks.
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.CdQ(), 1600, global::App.Resources.StringTable.Cdq()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.CdR(), 1310, global::App.Resources.StringTable.Cdr()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGR(), 1320, global::App.Resources.StringTable.CdS()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGr(), 1340, global::App.Resources.StringTable.Cds()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGS(), 1350, global::App.Resources.StringTable.CdT()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGs(), 1360, global::App.Resources.StringTable.Cdt()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGT(), 1370, global::App.Resources.StringTable.CdU()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGt(), 1300, global::App.Resources.StringTable.Cdu()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGU(), 1410, global::App.Resources.StringTable.CdV()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGu(), 1420, global::App.Resources.StringTable.Cdv()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGV(), 1430, global::App.Resources.StringTable.CdW()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGv(), 1450, global::App.Resources.StringTable.Cdw()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGW(), 1400, global::App.Resources.StringTable.CdX()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGU(), 1510, global::App.Resources.StringTable.Cdx()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGw(), 1520, global::App.Resources.StringTable.CdY()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGX(), 1530, global::App.Resources.StringTable.Cdy()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGV(), 1540, global::App.Resources.StringTable.CdZ()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGv(), 1550, global::App.Resources.StringTable.Cdz()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGx(), 1500, global::App.Resources.StringTable.CEA()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.CEa(), 1700, global::App.Resources.StringTable.CEB()));
            // From 2110 on, the same block pattern continues through the 2000 range, and the list
            // ends with 2900 followed by 2910.
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGY(), 2110, global::App.Resources.StringTable.CEb()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGy(), 2120, global::App.Resources.StringTable.CEC()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BGZ(), 2100, global::App.Resources.StringTable.CEc()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.CED(), 2210, global::App.Resources.StringTable.CEd()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgA(), 2220, global::App.Resources.StringTable.CEE()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bga(), 2200, global::App.Resources.StringTable.CEe()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgB(), 2310, global::App.Resources.StringTable.CEF()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgb(), 2320, global::App.Resources.StringTable.CEf()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgC(), 2330, global::App.Resources.StringTable.CEG()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgc(), 2340, global::App.Resources.StringTable.CEg()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgD(), 2350, global::App.Resources.StringTable.CEH()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgd(), 2300, global::App.Resources.StringTable.CEh()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgE(), 2410, global::App.Resources.StringTable.CEI()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.CEi(), 2421, global::App.Resources.StringTable.CEJ()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgF(), 2430, global::App.Resources.StringTable.CEj()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgf(), 2450, global::App.Resources.StringTable.CEK()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.XL(), 2460, global::App.Resources.StringTable.CEk()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgG(), 2400, global::App.Resources.StringTable.CEL()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgg(), 2510, global::App.Resources.StringTable.CEl()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgH(), 2520, global::App.Resources.StringTable.CEM()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgh(), 2500, global::App.Resources.StringTable.CEm()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.BgI(), 2900, global::App.Resources.StringTable.CEN()));
            this.Rows.Add(this.CreateRow(global::App.Resources.StringTable.Bgi(), 2910, global::App.Resources.StringTable.CEn()));
        }
        
        private global::Reporting2.ReportRow CreateRow(string caption, int lineCode, string key)
        {
            // GetValue with true reads the start row and fills CurrentValue; with false it reads
            // the end row and fills PreviousValue.
            return new global::Reporting2.ReportRow(caption, lineCode, key, this.GetValue(key, true), this.GetValue(key, false));
        }
        
        /// <summary>
        /// fromStart picks which row to read, and key names the value passed to
        /// RecordHelper.GetRowValue.
        /// </summary>
        private string GetValue(string key, bool fromStart)
        {
            // IIf evaluates both rows and returns object, which is cast to DataRow. The value
            // fetched by key is converted to double and formatted with CEO(), then converted back
            // to double and to a string, so the returned text is the default rendering of that
            // double rather than the formatted string.
            return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(global::App.Data4.RecordHelper.GetRowValue(((System.Data.DataRow)(Microsoft.VisualBasic.Interaction.IIf(fromStart, this.startRow, this.endRow))), key, global::App.Data4.RecordHelper.h.B)).ToString(global::App.Resources.StringTable.CEO())));
        }
    }
}
