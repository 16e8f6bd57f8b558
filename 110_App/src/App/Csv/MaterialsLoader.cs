using System;
using System.Collections;
using System.Text;
using log4net;
using App.Resources;
using Contracts;
using VB = Microsoft.VisualBasic;

namespace App.Csv {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class MaterialsLoader : ResultPublisher, IDocumentEvents {

        private const string MaterialsSection = "Материалы";

        protected MaterialsLoader(DateTime start) {            
            periodStart = start;
        }
        
        public MaterialsLoader(ref IList list, DateTime start) : this(start) {            
            items = list;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public string get_Enabled() {            
            return StringTable.dNR();
        }
        
        public void Execute(IRangeSource source) {            
            // Rejects a period that starts after the source's modification time; an equal time
            // passes.
            if (DateTime.Compare(periodStart, source.Modified()) > 0) {            
                throw new ComInvocationException(StringTable.dNf());
            }
            
            // Started is raised before the cancel check, so a run cancelled here raises started
            // but never finished.
            base.OnStarted();            
            if (this.get_Label()) {            
                return;
            }
                        
            ITextSettings settings = source.Range(StringTable.dNr());            
            settings.Enable(false);            
            settings.Round(periodStart, false);            
            ITextSettings handle = new global::App.Processing.ObjectHandle(source);            
            cursor = source.Worksheets();            
            cursor.Scroll(StringTable.BIb(), StringTable.ao(), (int) 1, false);            
            cursor.Within(periodStart, periodStart, StringTable.aWK());            
            cursor.Set((int) 1, StringTable.BFQ());            
            global::App.Processing.MaterialRecord record = null;            
            
            while (cursor.a(1)) {            
                // Only rows that pass Truncate(..., 0) become records; other rows are skipped
                // without notification.
                if (settings.Truncate(cursor.Parent().BS(), (int) 0)) {                
                    if (this.get_Label()) {                    
                        return;
                    }                    
                                        
                    record = new global::App.Processing.MaterialRecord();
                    record.SetCode(settings.Tag());                    
                    ((LedgerEntry) record).SetName(settings.Text());                    
                    ((IValueConverter2) (object) handle).Convert(settings.Label(StringTable.dNS()));                    
                    record.SetCategory(handle.Tag());                    
                    record.SetName(handle.Label(StringTable.dFr()).ToString().Trim());                    
                    
                    // Margin() is called for each record before its inner loop over the record's
                    // rows.
                    cursor.Margin();                    
                    
                    while (cursor.IsPrinted()) {                    
                        // Each pass overwrites the amount, so the value read on the last pass is
                        // the one kept.
                        record.SetAmount(cursor.Bottom());                        
                        // Balance is set only on rows where Sheet3().b() is true; otherwise the
                        // record keeps its previous balance.
                        if (cursor.Sheet3().b()) {                        
                            record.SetBalance(cursor.Scale(StringTable.aty()));
                        }
                    }
                    
                    this.AddEntry((IRowInfo) record);                    
                    this.OnItemAdded((IRowInfo) record);
                }
            }   
            
            base.OnFinished();
        }
    }
}

namespace App.Processing {

    internal class MaterialRecord : global::App.Csv.LedgerEntry, global::App.Csv.INamedItem, IRowInfo, System.ICloneable
    {
        private string name;
        [System.Runtime.CompilerServices.SpecialName]
        public override ContentKind Kind() { return ContentKind.Text; }

        [System.Runtime.CompilerServices.SpecialName]
        public string GetName() { return name; }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetName(string value) { name = value; }
    }
}

namespace App.Csv {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class CounterpartiesLoader : ResultPublisher, IDocumentEvents {

        private const string CounterpartiesSection = "Контрагенты";

        protected CounterpartiesLoader(DateTime start) {            
            periodStart = start;
        }
        
        public CounterpartiesLoader(ref IList list, DateTime start) : this(start) {            
            items = list;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public string get_Enabled() {            
            return StringTable.dNs();
        }
        
        public void Execute(IRangeSource source) {            
            if (DateTime.Compare(periodStart, source.Modified()) > 0) {                
                throw new ComInvocationException(StringTable.dNf());            
            }
            
            // First check: cancelled before start means no notifications at all.
            if (this.get_Label()) {                
                return;            
            }
            
            base.OnStarted();
            
            // Second check catches a cancel set by a started handler; the run then returns without
            // raising finished.
            if (this.get_Label()) {                
                return;
            }
            
            ITextSettings settings = source.Range(StringTable.dFq());            
            cursor = source.Worksheets();            
            cursor.Caption(StringTable.avC());            
            cursor.Within(periodStart, periodStart, StringTable.dNT());            
            cursor.Set((int) 1, StringTable.BFQ());            
            global::App.Processing.CounterpartyRecord record = null;            
            
            while (cursor.a(1)) {            
                if (settings.Truncate(cursor.Parent().BS(), (int) 0)) {                
                    if (this.get_Label()) {                    
                        return;
                    }                    
                                        
                    record = new global::App.Processing.CounterpartyRecord();
                    ((LedgerEntry) record).SetCode(settings.Tag());                    
                    ((LedgerEntry) record).SetName(settings.Text());                    
                    record.SetName(settings.Label(StringTable.dFs()).ToString().Trim());                    
                    string category = settings.Label(StringTable.Bwl()).ToString().Trim();                    
                    // Keeps the text before the first backslash, slash or space. For example,
                    // "12/34 x" gives "12". An empty cell gives "", because Split on an empty
                    // string returns one empty element.
                    record.SetCategory(category.Split(new char[] { '\\', '/', ' ' })[0].Trim());                    
                    
                    cursor.Margin();                    
                    
                    while (cursor.IsPrinted()) {                        
                        // Rows where Sheet3().B() is true add nothing to the running sum.
                        if (!cursor.Sheet3().B()) {                            
                            ((LedgerEntry) record).SetAmount(record.Weight() + cursor.Bottom());
                        }
                    }
                    
                    record.SetComment(StringTable.dNt());                     
                    
                    if (this.get_Label()) {                
                        return;
                    }
                    
                    // Records whose accumulated Weight() is zero or negative are dropped silently
                    // and never added or announced.
                    if (record.Weight() > (double) 0)
                    {                    
                        this.AddEntry((IRowInfo) record);                        
                        this.OnItemAdded((IRowInfo) record);
                    }
                }
            }
            
            base.OnFinished();
        }
    }
}

namespace App.Processing {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class CounterpartyRecord : global::App.Csv.LedgerEntry, global::App.Csv.ITimestampedText, IRowInfo, System.ICloneable {

        private string title;
        
        private string code;        
        
        private DateTime date;        
        
        private string address;
        
        [System.Runtime.CompilerServices.SpecialName]
        public string GetTitle() { return title; }
        
        [System.Runtime.CompilerServices.SpecialName]
        public void SetName(string value) { title = value; }
        
        [System.Runtime.CompilerServices.SpecialName]
        public string Address() { return address; }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetCode(string value) { address = value; }

        [System.Runtime.CompilerServices.SpecialName]
        public string GetCode() { return code; }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetCategory(string value) { code = value; }

        [System.Runtime.CompilerServices.SpecialName]
        public DateTime GetDate() { return date; }

        [System.Runtime.CompilerServices.SpecialName]
        public void RecordDate(DateTime value) { date = value; }

        [System.Runtime.CompilerServices.SpecialName]
        public override ContentKind Kind() { return ContentKind.Number; }

        [System.Runtime.CompilerServices.SpecialName]
        public override string Code() { return string.Empty; }

        [System.Runtime.CompilerServices.SpecialName]
        public override double Height() { return 1d; }
    }
}

namespace Contracts {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordEventArgs : EventArgs {
        
        private IMetadata record;

        public RecordEventArgs(IMetadata value) {            
            record = value;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public IMetadata Record() {            
            return record;
        }
    }
}

namespace App.Csv {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class ImportTask : IDocumentEvents {
        
        /// <summary>
        /// Three event slots, each with a lock-free add/remove pair below.
        /// </summary>
        private global::Contracts.w recordAdded;
        
        private EventHandler started;
        
        private EventHandler finished;
        
        private IList records;
        
        private string sheetName;
        
        private bool cancelled;
        
        private ILog log;
        
        [System.Runtime.CompilerServices.SpecialName]
        public void RecordAdded(global::Contracts.w handler) {            
            global::Contracts.w current = this.recordAdded;
            
            // Compare-and-swap retry: if another thread changed the field between the read and the
            // exchange, the loop recombines against the newer value, so no concurrent subscription
            // is lost.
            while (true) {                
                global::Contracts.w previous = current;                
                global::Contracts.w combined = ((global::Contracts.w) (Delegate.Combine(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref recordAdded, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void RecordAdded2(global::Contracts.w handler) {            
            global::Contracts.w current = this.recordAdded;
            
            while (true) {                
                global::Contracts.w previous = current;                
                // Delegate.Remove returns the list unchanged when the handler is absent, and
                // returns null when the last handler is removed.
                global::Contracts.w combined = ((global::Contracts.w) (Delegate.Remove(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref recordAdded, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Started(EventHandler handler) {            
            EventHandler current = this.started;
            
            while (true) {                
                EventHandler previous = current;                
                EventHandler combined = ((EventHandler) (Delegate.Combine(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref started, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Started2(EventHandler handler) {            
            EventHandler current = this.started;
            
            while (true) {                
                EventHandler previous = current;                
                EventHandler combined = ((EventHandler) (Delegate.Remove(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref started, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Finished(EventHandler handler) {            
            EventHandler current = this.finished;
            
            while (true) {                
                EventHandler previous = current;                
                EventHandler combined = ((EventHandler) (Delegate.Combine(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref finished, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Finished2(EventHandler handler) {            
            EventHandler current = this.finished;
            
            while (true) {                
                EventHandler previous = current;                
                EventHandler combined = ((EventHandler) (Delegate.Remove(previous, handler)));                
                current = System.Threading.Interlocked.CompareExchange(ref finished, combined, previous);
                
                if ((current == previous)) {                    
                    break;
                }
            }
        }

        protected ImportTask() {            
            log = log4net.LogManager.GetLogger(typeof(ImportTask));
        }
        
        public ImportTask(ref IList list, string name) : this() {            
            records = list;            
            sheetName = name;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public string get_Mode() {            
            return sheetName;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public void set_Label(string value) {            
            // Null is rejected with NullReferenceException; an empty name is accepted.
            if ((value == null) ) {                
                throw new NullReferenceException(StringTable.dNU());
            }
            
            sheetName = value;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public string get_Enabled() {            
            return StringTable.dNu();
        }
        
        public void Execute(IRangeSource source) {            
            log.Info((StringTable.dNV() + sheetName));            
            
            if (this.get_Label()) {                
                return;            
            }
            
            IFieldValues fields = source.Formats();            
            IColumnInfo columns = new global::App.Commit.TypedObject(source);            
            ILinkInfo link = new global::App.Commit.ExtendedObject(source);            
            ((IValueConverter2) columns).Convert(fields.Get(sheetName));            
            
            if (this.get_Label()) {                
                return;            
            }
            
            this.OnStarted();
            
            // The loop visits indices 1 through Width()-2. For example, Width() 5 gives indices 1,
            // 2 and 3; a Width() of 2 or less adds nothing.
            double last = checked((columns.Width() - 1d));
            
            for (int index = 1; index < last; index++) {                
                ((IValueConverter2) link).Convert(columns.Format(index));                
                ReportRow row = new ReportRow();
                row.Value(link.Target());
                row.Key(link.Address());
                row.DisplayText(link.Display());
                this.AddRecord((IMetadata) row);
                this.OnRecordAdded((IMetadata) row);

                // Cancellation is checked only after a row is added and announced, so that row
                // stays in the list.
                if (this.get_Label())
                {
                    return;
                }
            }
            
            // The completion line is logged only when the loop runs to the end without cancel.
            log.Info((StringTable.dNv() + sheetName));
            this.OnFinished();
        }
        
        protected virtual void AddRecord(IMetadata record) {            
            records.Add(record);            
            log.InfoFormat(StringTable.dNW(), record.Version2(), records.Count);
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public bool get_Label() {            
            return cancelled;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public void set_Enabled(bool value) {            
            cancelled = value;
        }
        
        protected virtual void OnRecordAdded(IMetadata record) {            
            if ((this.recordAdded != null)) {             
                recordAdded.Invoke(this, new RecordEventArgs(record));
            }
        }
        
        protected virtual void OnStarted() {            
            if ((this.started != null)) {            
                started.Invoke(this, EventArgs.Empty);
            }
        }
        
        protected virtual void OnFinished() {            
            if ((this.finished != null)) {
                finished.Invoke(this, EventArgs.Empty);
            }
        }
    }

    internal class ReportRow : IMetadata {

        private string key;
        
        private string displayText;
        
        private string value;
        
        [System.Runtime.CompilerServices.SpecialName]
        public string Version() { return key;}

        [System.Runtime.CompilerServices.SpecialName]
        public void Key(string text) { key = text;}

        [System.Runtime.CompilerServices.SpecialName]
        public string Version2() { return displayText;}

        [System.Runtime.CompilerServices.SpecialName]
        public void DisplayText(string text) { displayText = text;}

        [System.Runtime.CompilerServices.SpecialName]
        public string Revision() { return value;}

        [System.Runtime.CompilerServices.SpecialName]
        public void Value(string text) { value = text;}

        /// <summary>
        /// Shows the display text, falling back to the key when the display text is null or empty.
        /// </summary>
        public override string ToString() {            
            if (this.Version2() != null && this.Version2().Length != 0) {                
                return this.Version2();
            }
            
            return key;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public abstract class ReportBuilderBase : ImportStrategy {

        protected global::App.Access.B source;
        
        protected global::App.Access.d currentRow;
        
        protected ILog log;
        
        [System.Runtime.CompilerServices.SpecialName]
        public abstract string ReportName();
        
        [System.Runtime.CompilerServices.SpecialName]
        public global::App.Access.B Source() {            
            return source;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public void Source(global::App.Access.B value) {            
            source = value;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public global::App.Access.d CurrentRow() {            
            return currentRow;
        }
        
        public void Validate() {            
            if ((this.Source() == null)) {                
                throw new NullReferenceException(StringTable.dNw());
            }
            
            if (!this.Source().b()) {                
                throw new InvalidOperationException(StringTable.dNX());
            }
        }
        
        /// <summary>
        /// Tries sheets 1 to count in order and returns the first hit; returns null when no sheet
        /// matches or count is below 1.
        /// </summary>
        public global::App.Access.d FindFirstRow() {            
            this.Validate();            
            global::App.Access.d row = null;            
            int count = this.Source().c().A;
            
            for (int index = 1; (index <= count); index = checked(index + 1)) {                
                row = this.FindRow(index);                
                
                if ((row != null)) {                    
                    break;
                }
            }
            
            return row;
        }

        public abstract bool IsActive();

        protected ReportBuilderBase() {            
            source = null;
        }
        
        protected ReportBuilderBase(global::App.Access.B value) {                        
            source = value;
        }
        
        public virtual global::App.Access.IViewContext GetCursor() {            
            this.Validate();            
            
            global::App.Access.IViewContext cursor;
            
            // An inactive source yields null without searching for a header row.
            if ((this.IsActive() == false)) {                
                cursor = null;            
            }
            else {
                // currentRow must be set before CreateCursor, which reads it.
                currentRow = this.FindFirstRow();                
                cursor = this.CreateCursor();
            }
            
            return cursor;
        }
        
        protected abstract global::App.Access.IViewContext CreateCursor();
        
        protected abstract global::App.Access.d FindRow(int sheetIndex);
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public abstract class RowCursorBase : global::App.Access.IViewContext {

        protected ImportStrategy report;
        
        protected ILog log;
        
        protected int rowIndex;
        
        protected int limit;
        
        [System.Runtime.CompilerServices.SpecialName]
        public ImportStrategy Window() {
            return report;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        protected global::App.Access.B Source() {            
            return report.Source();
        }
        
        public abstract global::App.Access.IRecordSource Next();

        /// <summary>
        /// strategy.CurrentRow() must be non-null here, otherwise dereferencing it throws. Reading
        /// starts at the header row index, and Next advances before it reads.
        /// </summary>
        protected RowCursorBase(ImportStrategy strategy) {            
            if ((strategy == null)) {                
                throw new ArgumentNullException(StringTable.dNx());
            }
            
            report = strategy;            
            this.Source().a(strategy.CurrentRow().C.A);            
            rowIndex = strategy.CurrentRow().B;
        }
        
        /// <summary>
        /// A row counts as skipped when its first-column cell is empty or not an integer under the
        /// current culture; a parse failure is logged, not thrown.
        /// </summary>
        public virtual bool IsRowSkipped(V sheet, int column, int offset) {            
            string value = this.Source().A(sheet, this.Width(), (int) 1);            
            
            bool skipped;
            
            if ((value.Length == 0)) {                
                skipped = true;            
            }
            else {
                try {                    
                    int.Parse(value);
                    skipped = false;
                }
                catch (SystemException ex) {                    
                    log.Error(ex.Message, ex);                    
                    skipped = true;
                }
            }
            return skipped;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public int Width() {            
            return rowIndex;
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public int Height() {            
            return limit;
        }
        
        /// <summary>
        /// Parses with the current culture. A FormatException is rewrapped with the text and the
        /// original as inner exception; other parse exceptions propagate unchanged.
        /// </summary>
        protected double ParseAmount(string text) {            
            try {                
                return double.Parse(text);
            }            
            
            catch (FormatException ex) {            
                throw new FormatException(String.Format(StringTable.dNY(), text), ex);
            }
        }
    }
}

namespace App.Processing {

    [System.Runtime.InteropServices.ComVisible(true)]
    public class ValidatedReportBuilder : global::App.Csv.ReportBuilderBase {

        private const string FormCode = "0317015";

        public ValidatedReportBuilder(global::App.Access.B value) : base(value) {            
            log = log4net.LogManager.GetLogger(typeof(ValidatedReportBuilder));
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public override string ReportName() {            
            return StringTable.GetString23462();
        }
        
        /// <summary>
        /// Returns the column-1 cell of the first row whose columns 1, 2 and 14 match exactly
        /// (case-sensitive binary compare), or null if no row matches.
        /// </summary>
        protected override global::App.Access.d FindRow(int sheetIndex) {            
            int first = 1;            
            int rowCount = this.Source().d();            
            log.DebugFormat(StringTable.GetString23463(), (object) rowCount);            
            int last, row;            
            
            for (last = rowCount, row = first; row <= last; row = checked((row + 1))) {                
                if (VB.CompilerServices.Operators.CompareString(this.Source().A(sheetIndex, row, (int) 1), StringTable.aGo(), false) == 0
                    && VB.CompilerServices.Operators.CompareString(this.Source().A(sheetIndex, row, (int) 2), StringTable.Bpa(), false) == 0
                    && VB.CompilerServices.Operators.CompareString(this.Source().A(sheetIndex, row, (int) 14), StringTable.Bpn(), false) == 0) {                    
                    log.DebugFormat(StringTable.GetString23464(), sheetIndex, row, (int) 1);
                    
                    return ((global::App.Access.d) (((global::App.Csv.V) (this.Source().c()[sheetIndex])).a[row, (int) 1]));
                }
            }
            
            return null;
        }
        
        public override bool IsActive() {            
            this.Validate();            
            // The form is recognised by cell (6,13) equalling the report name, compared with
            // culture-sensitive CompareTo.
            string form = this.Source().A((int) 6, (int) 13);
                        
            return (StringTable.GetString23462().CompareTo(form) == 0);
        }
        
        protected override global::App.Access.IViewContext CreateCursor() {            
            if ((currentRow == null)) {                
                return null;            }
            
            // Column 5 of the header row must also match, otherwise there is no cursor even though
            // the header was found.
            bool matches = (VB.CompilerServices.Operators.CompareString(source.A(currentRow.C, currentRow.B, (int) 5), StringTable.rA(), false) == (int) 0);            
            log.Info(source.A(currentRow.C, currentRow.B, (int) 5));
            
            if (matches) {                
                return new FileRowCursor(this);            
            }
            else {                
                return null;            
            }
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class FileRowCursor : global::App.Csv.RowCursorBase
    {

        public FileRowCursor(ImportStrategy strategy) : base(strategy)
        {
            log = log4net.LogManager.GetLogger(typeof(FileRowCursor));
        }

        public override global::App.Access.IRecordSource Next()
        {
            // Moves to the next row before testing it, so the header row itself is never returned.
            rowIndex = checked(rowIndex + 1);
            global::App.Access.IRecordSource result;
            if (this.IsRowSkipped(this.Window().CurrentRow().C, this.Width(), 1))
            {
                // A skipped row yields null, which callers get as the end of data.
                result = null;
            }
            else
            {
                System.Text.StringBuilder text = new System.Text.StringBuilder();
                text.AppendFormat(StringTable.GetString23465(), System.IO.Path.GetFileName(this.Source().C()));
                Counterparty record = new Counterparty();
                ((global::App.Csv.RecordBase)record).Exists(this.Source().A(this.Width(), 1));
                // These notes are replaced at 961 by the built text; only the Path setting
                // survives.
                record.Note(StringTable.GetString23466());
                record.Path(StringTable.GetString23467());
                string amount = this.Source().A(this.Width(), 4);
                string reference = this.Source().A(this.Width(), 2);
                // The column-2 reference is appended only when non-empty.
                if (reference.Length > 0)
                {
                    text.AppendFormat(StringTable.GetString23468(), reference);
                }
                // An empty column 1 aborts the whole import instead of skipping the row.
                if (record.GetInstance().Length == 0)
                {
                    throw new global::App.Access.ImportException(StringTable.GetString23469(), null, StringTable.GetString23470());
                }
                if (amount.Length > 0)
                {
                    ((global::App.Csv.RecordBase)record).Amount(this.ParseAmount(amount));
                }
                else
                {
                    // An empty column 4 aborts the import; a non-numeric one fails in ParseAmount.
                    throw new global::App.Access.ImportException(StringTable.GetString23469(), null, StringTable.GetString23471());
                }
                record.Note(text.ToString());
                result = record;
            }
            return result;
        }

        public override bool IsRowSkipped(global::App.Csv.V sheet, int column, int offset)
        {
            string value = this.Source().A(sheet, this.Width(), 1);
            bool skipped;
            if (value.Length == 0)
            {
                skipped = true;
            }
            else
            {
                // Skipped when empty or equal to the end-marker string; unlike the base version,
                // no integer check is made.
                skipped = value.CompareTo(StringTable.GetString23472()) == 0;
            }
            return skipped;
        }
    }

}
