/*
 * Opens and closes a session around an external application object, reads per-index descriptors
 * from a range source into text records, and turns worksheet rows into counterparty records whose
 * amount sums the rows that follow them. EnterpriseSession owns the application object under a
 * lock and hands it out as an IRangeSource, which RowReader and the importers then read. Records
 * share RecordBase, whose null-checked Path and Exists setters fill parent and instance. Derived
 * classes add setters of the same names for their own fields. Importers must be opened before
 * Build is called, and each Build call advances a shared reader past the rows it consumes.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Threading;
using App.Access;
using App.Commit;
using App.Csv;
using App.Resources;
using Contracts;

namespace App.Access
{
    [ComVisible(true)]
    public class ImportException : Exception
    {
        /// <summary>
        /// Extra information beyond the message; it stays null unless the three-argument
        /// constructor is used, and Detail returns it as is.
        /// </summary>
        private string detail;

        public ImportException(string message)
            : base(message)
        {
        }

        public ImportException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public ImportException(string message, Exception innerException, string detail)
            : this(message, innerException)
        {
            this.detail = detail;
        }

        public string Detail()
        {
            return detail;
        }
    }

    [ComVisible(true)]
    public sealed class EnterpriseSession : IDisposable
    {
        /// <summary>
        /// Created by Open and cleared by Close or Release; it is null whenever no application is
        /// held, which is also what Connection then returns.
        /// </summary>
        private ComApplication application;

        /// <summary>
        /// True only between a successful Open and the next Close.
        /// </summary>
        private bool isOpen;

        private const string AlreadyOpenMessage = "1C уже открыто.";

        private const string InitFailedMessage = "Не удалось инициализировать объект 1С.Предприятие";

        private const string AlreadyClosedMessage = "1C уже закрыто.";

        /// <summary>
        /// Set once Release runs with true; Shutdown and Dispose pass its negation, so the
        /// application is released at most once through them.
        /// </summary>
        private bool disposed;

        /// <summary>
        /// Guards isOpen and application in Open, Close, IsOpen and Release; Connection reads
        /// application without taking it.
        /// </summary>
        private object syncRoot;

        public EnterpriseSession()
        {
            syncRoot = new object();
        }

        public void Open()
        {
            // Holding the lock for the whole method keeps two concurrent callers from each
            // creating an application object.
            lock (syncRoot)
            {
                if (isOpen)
                {
                    throw new ApplicationException(StringTable.Buj());
                }
                // A failure inside the constructor is rewrapped as EnterpriseException, keeping
                // the original as inner exception.
                try
                {
                    application = new ComApplication();
                }
                catch (Exception innerException)
                {
                    throw new EnterpriseException(StringTable.BuK(), innerException);
                }
                // A false result from A(false, false) counts as a failed start: the object is
                // disposed and the field cleared, so the session stays closed and Open can be
                // retried.
                if (!application.A(false, false))
                {
                    application.Dispose();
                    application = null;
                    throw new EnterpriseException(StringTable.BuK());
                }
                // Set only after both creation and the A check succeed, so any exception thrown
                // above leaves the session closed.
                isOpen = true;
            }
        }

        public void Close()
        {
            lock (syncRoot)
            {
                // Closing a session that is not open is an error, mirroring Open's refusal to open
                // twice.
                if (!isOpen)
                {
                    throw new ApplicationException(StringTable.Buk());
                }
                ReleaseApplication();
                isOpen = false;
            }
        }

        /// <summary>
        /// Returns the live application without locking; the result is null before Open, after
        /// Close and after Release.
        /// </summary>
        public IRangeSource Connection()
        {
            return application;
        }

        /// <summary>
        /// Dispose runs on a newly started thread and Join blocks the caller until it ends, so the
        /// field is cleared only after disposal finishes. Every caller holds syncRoot, so other
        /// locking methods wait meanwhile.
        /// </summary>
        private void ReleaseApplication()
        {
            if (application != null)
            {
                Thread thread = new Thread(application.Dispose);
                thread.Start();
                thread.Join();
                application = null;
            }
        }

        public bool IsOpen()
        {
            lock (syncRoot)
            {
                return isOpen;
            }
        }

        /// <summary>
        /// Does nothing when release is false; both public entry points pass !disposed, so a second
        /// Shutdown or Dispose call has no effect.
        /// </summary>
        private void Release(bool release)
        {
            lock (syncRoot)
            {
                if (release)
                {
                    ReleaseApplication();
                    disposed = true;
                }
            }
        }

        public void Shutdown()
        {
            Release(!disposed);
        }

        /// <summary>
        /// Explicit implementation, reachable only through an IDisposable reference such as a using
        /// block; Shutdown offers the same release by name.
        /// </summary>
        void IDisposable.Dispose()
        {
            Release(!disposed);
        }
    }

    [ComVisible(true)]
    public class EnterpriseException : ApplicationException
    {
        public EnterpriseException()
        {
        }

        public EnterpriseException(string message)
            : base(message)
        {
        }

        public EnterpriseException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Serialization constructor, used when the exception is deserialized.
        /// </summary>
        public EnterpriseException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    [ComVisible(true)]
    public class SourceEventArgs : EventArgs
    {
        private ITextProvider provider;

        /// <summary>
        /// Event data carrying one ITextProvider, which Payload returns unchanged.
        /// </summary>
        public SourceEventArgs(ITextProvider provider)
        {
            this.provider = provider;
        }

        public ITextProvider Payload()
        {
            return provider;
        }
    }

    [ComVisible(true)]
    public class RowReader
    {
        /// <summary>
        /// Builds one text record per index of the sheet named sheetName, skipping index 0. The
        /// columns object is converted from that sheet's format entry. For each index, the single
        /// cell object is re-converted from that index's format, and its Target, Address and
        /// Display values are copied into a new SourceRecord.
        /// </summary>
        public static ITextProvider[] IReader(string sheetName, IRangeSource source)
        {
            IFieldValues formats = source.Formats();
            TypedObject columns = new TypedObject(source);
            ExtendedObject cell = new ExtendedObject(source);
            ((IValueConverter2)columns).Convert(formats.Get(sheetName));
            // Width must be at least 1: a width of 4 gives 3 records, indices 1, 2 and 3 stored at
            // positions 0, 1 and 2. A width of 0 makes the array length negative, and the
            // allocation throws.
            int count = (int)columns.Width();
            ITextProvider[] result = new ITextProvider[count - 1];
            for (int index = 1; index < count; index++)
            {
                ((IValueConverter2)cell).Convert(columns.Format(index));
                SourceRecord record = new SourceRecord();
                record.Description(cell.Target());
                // Address goes through Code, which stores it as the record's title.
                record.Code(cell.Address());
                record.Name(cell.Display());
                result[index - 1] = record;
            }
            return result;
        }
    }
}

namespace App.Csv
{
    /// <summary>
    /// Holder of a title, a name and a description; the title's setter is named Code.
    /// </summary>
    internal class SourceRecord : ITextProvider
    {
        private string title;

        private string name;

        private string description;

        public SourceRecord()
        {
        }

        public string GetTitle()
        {
            return title;
        }

        public void Code(string value)
        {
            title = value;
        }

        public string Name()
        {
            return name;
        }

        public void Name(string value)
        {
            name = value;
        }

        public string Description()
        {
            return description;
        }

        public void Description(string value)
        {
            description = value;
        }

        /// <summary>
        /// Shows the name when it is non-null and non-empty, otherwise the title, which may itself
        /// be null.
        /// </summary>
        public override string ToString()
        {
            if (Name() != null && Name().Length != 0)
            {
                return Name();
            }
            return title;
        }
    }

    /// <summary>
    /// Base for readers that walk a worksheet view: derived classes set reader and lastDate in Open
    /// and return one record per Build call.
    /// </summary>
    [ComVisible(true)]
    public abstract class RecordReaderBase : IDateFilter
    {
        protected IWorksheetView reader;

        protected DateTime lastDate;

        protected bool isFinished;

        private bool cancelled;

        public abstract IRecordSource Build();

        public abstract void Open(DateTime date, IRangeSource source);

        protected RecordReaderBase()
        {
        }

        /// <summary>
        /// Opens at the source's own modification date.
        /// </summary>
        public virtual void Open(IRangeSource source)
        {
            Open(source.Modified(), source);
        }

        public bool IsCancelled()
        {
            return cancelled;
        }

        /// <summary>
        /// Setting this makes a Build call that finishes reading its row return null instead of the
        /// record.
        /// </summary>
        public void IsCancelled(bool value)
        {
            cancelled = value;
        }

        /// <summary>
        /// Calls reader.a(1) until it returns false, stopping at the first row where settings is
        /// not bold and Truncate(reader.Parent().BS(), 0) is true. The reader keeps its position,
        /// so the next call resumes after the row just matched.
        /// </summary>
        protected virtual bool SeekRow(ITextSettings settings)
        {
            while (reader.a(1))
            {
                if (!settings.IsBold() && settings.Truncate(reader.Parent().BS(), 0))
                {
                    return true;
                }
            }
            return false;
        }
    }
}

namespace App.Processing
{
    [ComVisible(true)]
    public class CounterpartyImporter : RecordReaderBase
    {
        private const string SheetName = "Контрагенты";

        /// <summary>
        /// Obtained in Open and read by SeekRow and Build; it is null until Open runs, so Build
        /// must come after Open.
        /// </summary>
        private ITextSettings settings;

        public override void Open(DateTime date, IRangeSource source)
        {
            lastDate = date;
            // A date later than the source's modification time is rejected with DataException; an
            // equal date is accepted.
            if (DateTime.Compare(lastDate, source.Modified()) > 0)
            {
                throw new DataException(StringTable.dNf());
            }
            settings = source.Range(StringTable.dFq());
            reader = source.Worksheets();
            reader.Caption(StringTable.avC());
            // Within is called with lastDate as both bounds; a false result aborts with
            // InvalidOperationException before Set is reached.
            if (!reader.Within(lastDate, lastDate, StringTable.dNT()))
            {
                throw new InvalidOperationException(StringTable.GetString23479());
            }
            reader.Set(1, StringTable.BFQ());
        }

        /// <summary>
        /// Returns the next counterparty record, or null at end of data or after cancellation; each
        /// call consumes the matched row and the rows summed after it.
        /// </summary>
        public override IRecordSource Build()
        {
            if (!SeekRow(settings))
            {
                return null;
            }
            // The RecordBase casts select the base Exists and Path, which store instance and
            // parent and throw on null. The uncast Path call resolves to Counterparty's own method
            // and stores the header instead.
            Counterparty counterparty = new Counterparty();
            ((RecordBase)counterparty).Exists(settings.Tag());
            ((RecordBase)counterparty).Path(settings.Text());
            counterparty.Path(settings.Label(StringTable.dFs()).ToString().Trim());
            counterparty.Note(StringTable.dNt());
            string code = settings.Label(StringTable.Bwl()).ToString().Trim();
            // Only the text before the first backslash, slash or space is kept: "A12/3 x" gives
            // "A12", and an empty code gives an empty string. Counterparty.Remove stores it as the
            // footer.
            counterparty.Remove(code.Split('\\', '/', ' ')[0].Trim());
            reader.Margin();
            // Adds Bottom() for each following row while IsPrinted() holds, skipping rows where
            // Sheet3().B() is true. Amount starts at 0 from the base constructor, so rows of 5 and
            // 7 give 12.
            while (reader.IsPrinted())
            {
                if (!reader.Sheet3().B())
                {
                    counterparty.Amount(counterparty.Amount() + reader.Bottom());
                }
            }
            counterparty.Note(StringTable.dNt());
            // Cancellation is checked only after the row is fully read, and it yields null, the
            // same result as end of data.
            if (IsCancelled())
            {
                return null;
            }
            return counterparty;
        }

        /// <summary>
        /// Same scan as the base version but without the bold check, so bold rows also qualify.
        /// </summary>
        protected override bool SeekRow(ITextSettings settings)
        {
            while (reader.a(1))
            {
                if (settings.Truncate(reader.Parent().BS(), 0))
                {
                    return true;
                }
            }
            return false;
        }
    }

    /// <summary>
    /// Record whose Path, Exists and Remove hide base methods of the same names. Through a
    /// Counterparty reference they fill header, address and footer; through a RecordBase reference
    /// they fill parent, instance and comment.
    /// </summary>
    [ComVisible(true)]
    public class Counterparty : RecordBase, IDocumentHeader, IRecordSource, ICloneable
    {
        private string header;

        private string footer;

        private DateTime date;

        private string address;

        public string GetHeader()
        {
            return header;
        }

        public void Path(string value)
        {
            header = value;
        }

        public string Address()
        {
            return address;
        }

        public void Exists(string value)
        {
            address = value;
        }

        public string GetFooter()
        {
            return footer;
        }

        public void Remove(string value)
        {
            footer = value;
        }

        public DateTime GetDate()
        {
            return date;
        }

        public void Date(DateTime value)
        {
            date = value;
        }

        public override SortField Owner()
        {
            return SortField.Type;
        }

        /// <summary>
        /// Always empty, whatever the base Remove stored.
        /// </summary>
        public override string Comment()
        {
            return string.Empty;
        }

        /// <summary>
        /// Fixed at 1; the base Quantity setter still stores a value, but this getter ignores it.
        /// </summary>
        public override double Quantity()
        {
            return 1.0;
        }
    }
}

namespace App.Csv
{
    /// <summary>
    /// Shared record data: parent, instance, amount, quantity, comment and a free-text note; Owner
    /// gives each subclass's sort field.
    /// </summary>
    [ComVisible(true)]
    public abstract class RecordBase : IRecordSource, ICloneable
    {
        private string instance;

        private string parent;

        private double amount;

        private double quantity;

        private string comment;

        private string note;

        public abstract SortField Owner();

        /// <summary>
        /// Starts with empty strings and zero amount; quantity, comment and note keep their
        /// defaults.
        /// </summary>
        public RecordBase()
            : this(string.Empty, string.Empty, 0.0)
        {
        }

        public RecordBase(string parent, string instance)
            : this(parent, instance, 0.0)
        {
        }

        public RecordBase(string parent, string instance, double amount)
        {
            this.parent = parent;
            this.instance = instance;
            this.amount = amount;
        }

        public string Parent()
        {
            return parent;
        }

        /// <summary>
        /// Null is rejected with NullReferenceException; an empty string is accepted.
        /// </summary>
        public void Path(string value)
        {
            if (value == null)
            {
                throw new NullReferenceException(StringTable.dNE());
            }
            parent = value;
        }

        public string GetInstance()
        {
            return instance;
        }

        /// <summary>
        /// Same null rule as Path, with an ArgumentNullException attached as inner exception.
        /// </summary>
        public void Exists(string value)
        {
            if (value == null)
            {
                throw new NullReferenceException(StringTable.dNe(), new ArgumentNullException(StringTable.Oi()));
            }
            instance = value;
        }

        public double Amount()
        {
            return amount;
        }

        public void Amount(double value)
        {
            amount = value;
        }

        public virtual double Quantity()
        {
            return quantity;
        }

        public virtual void Quantity(double value)
        {
            quantity = value;
        }

        /// <summary>
        /// Shallow copy of every field, derived ones included; the string fields are shared, but
        /// strings cannot change, so edits to one copy do not reach the other.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }

        public virtual string Comment()
        {
            return comment;
        }

        /// <summary>
        /// Setter for comment despite its name; it is virtual, so subclasses may redirect it.
        /// </summary>
        public virtual void Remove(string value)
        {
            comment = value;
        }

        public string Note()
        {
            return note;
        }

        public void Note(string value)
        {
            note = value;
        }
    }
}

namespace App.Adapters2
{
    /// <summary>
    /// Record sorted by SortField.Date that adds a subtitle and an item value next to the base
    /// amount; AccountEntryBuilder fills one from each worksheet row.
    /// </summary>
    [ComVisible(true)]
    public class Document2 : RecordBase, ITitled, IRecordSource, ICloneable
    {
        private string subtitle;

        private double itemValue;

        public override SortField Owner()
        {
            return SortField.Date;
        }

        public string GetSubtitle()
        {
            return subtitle;
        }

        public void Label(string value)
        {
            subtitle = value;
        }

        public double Value()
        {
            return itemValue;
        }

        public void Value(double value)
        {
            itemValue = value;
        }
    }
}

namespace App.Access
{
    /// <summary>
    /// Raised by CounterpartyImporter.Open when the requested date is later than the source's
    /// modification time.
    /// </summary>
    [ComVisible(true)]
    public class DataException : ApplicationException
    {
        public DataException()
        {
        }

        public DataException(string message)
            : base(message)
        {
        }

        public DataException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
