/*
 * Defines address and contact record types, an in-memory record group with paging and matching,
 * wrappers that forward to a document, and XML-serialisable settings with toggle options and
 * column formats. ItemGroup creates records, keeps them in its entries list, and filters that list
 * by type and by an upper-cased prefix of the formatted party name. ObservableGroup pairs a source
 * document with a new ItemGroup as its container. Its ItemAppender session copies each item it is
 * handed into a new record made by the source, choosing a legal-person or natural-person copy from
 * the type the item reports. MessageBuilder folds the messages a LimitApplier reports for one item
 * into a single text. AppSettings2 holds the shared list of export formatters that NameValidator
 * checks names against.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using App.Access;
using App.Addressing;
using App.Adapters2;
using App.Binding;
using App.Calendar.Refresh;
using App.Calendar.Services;
using App.Controls;
using App.Core2;
using App.CreditorDemands;
using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Lists;
using App.Processing;
using App.Resources;
using App.Schema;
using App.Views3;
using AddressSheets;

namespace AddressSheets
{
    /// <summary>
    /// Record whose text fields are backing-field properties or get/set method pairs; the only
    /// logic is the lazily created Alias and the type reported by GetErrorCount.
    /// </summary>
    public class RecordBase : EntityBase, IFieldItem, IReportable2, ITypeProvider, INameHolder, IPayloadSource, IVisitable, IItemVisitor, IAddressBook, IListProvider, IExtendedItem, IContactRecord, ITextFields, IAliasSource, ISettingsNode, IValueBox
    {
        private string HeaderInternal;

        private string FooterInternal;

        private string SubtitleInternal;

        private string RemarksInternal;

        private string NotesInternal;

        private string TitleInternal;

        private string DescriptionInternal;

        private string StreetInternal;

        private string CityInternal;

        private string PostcodeInternal;

        private ShippingInfo AliasInternal;

        public object Value
        {
            get { return ValueInternal; }
            set { ValueInternal = value; }
        }

        public string Header
        {
            get { return HeaderInternal; }
            set { HeaderInternal = value; }
        }

        public string Footer
        {
            get { return FooterInternal; }
            set { FooterInternal = value; }
        }

        public string Subtitle
        {
            get { return SubtitleInternal; }
            set { SubtitleInternal = value; }
        }

        /// <summary>
        /// Notes4 and Remarks share RemarksInternal: Remarks is write-only and Notes4 is read-only,
        /// so a value written through Remarks is read back through Notes4.
        /// </summary>
        public string Notes4
        {
            get { return RemarksInternal; }
        }

        public string Remarks
        {
            set { RemarksInternal = value; }
        }

        public string Notes
        {
            get { return NotesInternal; }
            set { NotesInternal = value; }
        }

        public string GetTitle()
        {
            return TitleInternal;
        }

        public void SetTitle(string title)
        {
            TitleInternal = title;
        }

        public string GetDescription()
        {
            return DescriptionInternal;
        }

        public void SetDescription(string description)
        {
            DescriptionInternal = description;
        }

        public string Street
        {
            get { return StreetInternal; }
            set { StreetInternal = value; }
        }

        public string City
        {
            get { return CityInternal; }
            set { CityInternal = value; }
        }

        public string Postcode
        {
            get { return PostcodeInternal; }
            set { PostcodeInternal = value; }
        }

        /// <summary>
        /// Returns the live ItemsInternal list rather than a copy, so callers that add or remove
        /// entries change this record's own state.
        /// </summary>
        public IList GetProcessedCount()
        {
            return ItemsInternal;
        }

        /// <summary>
        /// Reports RecordBase, and ExtendedRecord inherits this override unchanged;
        /// ItemAppender.Process decides an item's kind from this returned type rather than from
        /// GetType.
        /// </summary>
        public override Type GetErrorCount()
        {
            return typeof(RecordBase);
        }

        private object ValueInternal = Guid.Empty;

        /// <summary>
        /// Assigned only by this initializer, so GetProcessedCount never returns null.
        /// </summary>
        private IList ItemsInternal = new ArrayList();

        public RecordBase()
        {
        }

        /// <summary>
        /// Sets the two address fields through their properties; every other field keeps its
        /// default.
        /// </summary>
        public RecordBase(string street, string city)
        {
            Street = street;
            City = city;
        }

        /// <summary>
        /// Created on first read and then kept, so the getter never returns null and repeated reads
        /// return the same ShippingInfo; with no setter, callers change it only through the
        /// returned object.
        /// </summary>
        public IRecipientContact Alias
        {
            get
            {
                if (AliasInternal == null)
                {
                    AliasInternal = new ShippingInfo();
                }

                return AliasInternal;
            }
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Plain holder of three address parts with no checks; ExtendedRecord creates one lazily for
    /// its Address.
    /// </summary>
    public class AddressInfo : IPostalAddress
    {
        private string StreetInternal;

        private string CityInternal;

        private string RegionInternal;

        public string Street
        {
            get { return StreetInternal; }
            set { StreetInternal = value; }
        }

        public string City
        {
            get { return CityInternal; }
            set { CityInternal = value; }
        }

        public string Region
        {
            get { return RegionInternal; }
            set { RegionInternal = value; }
        }

        public AddressInfo()
        {
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Link from a view to its parent record; Refresh detaches the link from the parent when the
    /// parent is an EntityBase.
    /// </summary>
    public class ParentLink : IRecordView
    {
        internal IReportable2 parent;

        // Constructor
        public ParentLink(IReportable2 parent)
        {
            this.parent = parent;
        }

        public IReportable2 Record
        {
            get { return parent; }
        }

        private IDetailsProvider m_sheet;

        public IDetailsProvider Sheet
        {
            get { return m_sheet; }
            set { m_sheet = value; }
        }

        private string m_title;

        public string Title
        {
            get { return m_title; }
            set { m_title = value; }
        }

        private string m_caption;

        public string Caption
        {
            get { return m_caption; }
            set { m_caption = value; }
        }

        /// <summary>
        /// Removes this link from the container's items list and clears the container's status if
        /// it is this same object; when the parent is not an EntityBase nothing changes.
        /// </summary>
        public void Refresh()
        {
            var container = parent as EntityBase;
            if (container != null)
            {
                container.items.Remove(this);
                // Both sides are cast to object so the test is reference identity, whatever
                // equality operators the declared types define.
                if ((object)container.status == (object)this)
                {
                    container.status = null;
                }
            }
        }
    }
}

namespace AddressSheets
{
    public class ExtendedRecord : RecordBase, IDetailsProvider, IFieldItem, IReportable2, ITypeProvider, INameHolder, IPayloadSource, IVisitable, IItemVisitor, IAddressBook, IListProvider
    {
        private AddressInfo AddressInternal;

        /// <summary>
        /// Lazily creates an empty AddressInfo on first read, so Address is never null and edits
        /// made through the returned object stay on this record.
        /// </summary>
        public IPostalAddress Address
        {
            get
            {
                if (AddressInternal == null)
                {
                    AddressInternal = new AddressInfo();
                }

                return AddressInternal;
            }
        }

        public ExtendedRecord()
        {
        }

        public ExtendedRecord(string street, string city)
            : base(street, city)
        {
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Case-insensitive prefix matcher over the trimmed party text of records; ItemGroup.QueryPage
    /// uses it to filter rows.
    /// </summary>
    public class PrefixFilter : IFilterMatcher
    {
        private string MatchValueInternal;

        // Constructor
        public PrefixFilter(string name)
        {
            // Upper-cased once here so each Matches call only upper-cases the candidate; a null
            // name throws at construction.
            MatchValueInternal = name.ToUpper();
        }

        public bool Matches(object obj)
        {
            // The object must be an IReportable2 or the cast throws. Example: prefix "sm" is
            // stored as "SM", and a party formatted as "Smith" becomes "SMITH", which starts with
            // "SM", so it matches; an empty prefix matches every record.
            return PartyDispatcher.FormatPartyTrimmed((IReportable2)obj).ToUpper().StartsWith(MatchValueInternal);
        }
    }
}

namespace App.Calendar.Services
{
    public class LabelItem : StatusEntry, IKeyValue
    {
        private string KeyInternal;

        public string Key
        {
            get { return KeyInternal; }
            set { KeyInternal = value; }
        }

        public LabelItem()
        {
            // The parameterless constructor starts Key at the string table's empty text rather
            // than null.
            KeyInternal = StringTable.EmptyText();
        }

        public LabelItem(string key)
        {
            KeyInternal = key;
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Job state tied to an owner entity; Reset unregisters it from the owner's links list.
    /// </summary>
    public class ListItem : IJobState
    {
        private EntityBase _owner;

        private StatusEntry _status;

        private bool _isLocked;

        private string _label = StringTable.EmptyText();

        private string _notes = StringTable.EmptyText();

        // Constructor
        public ListItem(EntityBase owner)
        {
            _owner = owner;
        }

        public string Label
        {
            get { return _label; }
            set { _label = value; }
        }

        public string Notes
        {
            get { return _notes; }
            set { _notes = value; }
        }

        public StatusEntry Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public bool IsLocked
        {
            get { return _isLocked; }
            set { _isLocked = value; }
        }

        public void Reset()
        {
            // Removes only this object from the owner's links; the label, notes, status and lock
            // flag are left as they are.
            _owner.links.Remove(this);
        }
    }
}

namespace App.Calendar.Refresh
{
    /// <summary>
    /// In-memory document: each creation method makes a new record, appends it to entries (or to
    /// items, for LabelItem) and returns it, and the query methods read those lists.
    /// </summary>
    public class ItemGroup : IDocument, IItemProvider, IRegistryCatalog, IListProvider, IRecordFactory, IReportSource, IBatchSource, IPersonQuery
    {
        private bool isAvailable;

        private string tag;

        private IList rows;

        /// <summary>
        /// Virtual so subclasses can supply another clock; each call returns a new
        /// SystemTimeSource.
        /// </summary>
        public virtual IClock GetContext() => new SystemTimeSource();

        public virtual IDisplayTextProvider LookupRecord(IReportable2 record, string ab, string ac) => null;

        /// <summary>
        /// Empty here; GroupCursor.Run calls it, so a subclass override is what running a session
        /// executes.
        /// </summary>
        public virtual void Refresh()
        {
        }

        public IList GetCodes() => codes;

        public void Apply(ReportRow row)
        {
        }

        public virtual void Store(ITypeProvider item)
        {
        }

        public IList GetProcessedCount() => processed;

        public virtual IDisplayTextProvider Create(ITypeProvider item, string ab, string ac) => null;

        public IList GetEntries() => entries;

        /// <summary>
        /// Appends a new Order to entries before returning it, so GetEntries, FindMatch and
        /// ClearRecords see it.
        /// </summary>
        public IListItem CreateCreditNote(INode node)
        {
            var order = new Order();
            entries.Add(order);
            return order;
        }

        /// <summary>
        /// Appends a new RecordBase to entries before returning it.
        /// </summary>
        public IFieldItem CreateDocument(INode node)
        {
            var record = new RecordBase();
            entries.Add(record);
            return record;
        }

        public INode CreateSession()
        {
            return new GroupCursor(this);
        }

        /// <summary>
        /// Linear scan that compares the trimmed formatted party text of each entry with that of
        /// item using ordinal string equality and returns the first match, or null. Each entry is
        /// cast to IReportable2, so a collection holding other types throws.
        /// </summary>
        public static IReportable2 FindMatch(IDocument collection, IReportable2 item)
        {
            string key = PartyDispatcher.FormatPartyTrimmed(item);
            foreach (IReportable2 entry in collection.GetEntries())
            {
                if (PartyDispatcher.FormatPartyTrimmed(entry) == key)
                {
                    return entry;
                }
            }

            return null;
        }

        /// <summary>
        /// Uses as, so an item that is not an IReportable2 reaches FindMatch as null.
        /// </summary>
        public ITypeProvider Find(ITypeProvider item)
        {
            return FindMatch(this, item as IReportable2);
        }

        public bool IsAvailable
        {
            get { return isAvailable; }
            set { isAvailable = value; }
        }

        /// <summary>
        /// Read-only here; SetTag is the only writer.
        /// </summary>
        public string Tag
        {
            get { return tag; }
        }

        public void SetTag(string value)
        {
            tag = value;
        }

        /// <summary>
        /// Clears entries only; items, codes, processed and the cached rows view are kept.
        /// </summary>
        public void ClearRecords()
        {
            entries.Clear();
        }

        /// <summary>
        /// Appends a new ExtendedRecord, which implements IDetailsProvider, to entries.
        /// </summary>
        public IDetailsProvider FindWorkItem(INode node)
        {
            var record = new ExtendedRecord();
            entries.Add(record);
            return record;
        }

        /// <summary>
        /// Builds the view of entries filtered by IDetailsProvider on the first call and caches it
        /// in rows, so every later call returns the same list object.
        /// </summary>
        public IList GetRows()
        {
            if (rows == null)
            {
                IFilterMatcher matcher = new TypeFilter(typeof(IDetailsProvider));
                IEnumerable filtered = new FilteredEnumerable(entries, matcher);
                rows = new EnumerableList(filtered);
            }

            return rows;
        }

        /// <summary>
        /// Filters GetRows with a PrefixFilter. total receives the number of all matching rows, not
        /// the size of the returned page, so callers can work out the page count: 23 matches with
        /// pageSize 10 give total 23 and three pages.
        /// </summary>
        public IList QueryPage(string prefix, int pageIndex, int pageSize, ref int total)
        {
            IFilterMatcher matcher = new PrefixFilter(prefix);
            IEnumerable filtered = new FilteredEnumerable(GetRows(), matcher);
            total = new EnumerableList(filtered).Count;
            return new EnumerableList(new PageEnumerable(filtered, pageSize, pageIndex));
        }

        /// <summary>
        /// Creates a LabelItem with the empty key and adds it to items, not entries, so GetItems
        /// sees it but the record queries do not.
        /// </summary>
        public StatusEntry Resolve(INode node)
        {
            var label = new LabelItem();
            items.Add(label);
            return label;
        }

        public IList GetItems() => items;

        /// <summary>
        /// As an iterator, nothing runs until enumeration starts. The first MoveNext yields a
        /// sample Order whose header comes from the string table, and the next raises
        /// ImportException, so a caller that enumerates fully receives the sample and then the
        /// exception.
        /// </summary>
        public IEnumerable<IReportable2> Search(IGroupedItems group, RecordKind kind)
        {
            Order sample = new Order(StringTable.DefaultOrderText1(), StringTable.DefaultOrderText2(), StringTable.DefaultOrderText3());
            sample.Header = StringTable.GetString24401();
            yield return sample;
            throw new ImportException(StringTable.GetString24402());
        }

        public IReportable2 Find(IValueBox value)
        {
            return null;
        }

        /// <summary>
        /// items receives the LabelItems from Resolve; entries receives every record from
        /// CreateCreditNote, CreateDocument and FindWorkItem.
        /// </summary>
        private ArrayList items = new ArrayList();

        private ArrayList entries = new ArrayList();

        private IList codes = new ArrayList();

        private IList processed = new ArrayList();

        public ItemGroup()
        {
        }

        /// <summary>
        /// Session node for an ItemGroup: Run forwards to the owner's virtual Refresh, and Copy
        /// makes a new cursor over the same owner.
        /// </summary>
        private class GroupCursor : INode
        {
            private readonly ItemGroup owner;

            public GroupCursor(ItemGroup owner)
            {
                this.owner = owner;
            }

            public void Run()
            {
                owner.Refresh();
            }

            public void Reset()
            {
            }

            public IEnumerable GetChildren() => null;

            public INode Copy() => new GroupCursor(owner);
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Immutable pair of labels fixed by the constructor; TitlePair below has the same shape.
    /// </summary>
    public class NamePair : ILabelPair
    {
        private string FirstLabelInternal;

        private string SecondLabelInternal;

        // Constructor
        public NamePair(string firstLabel, string secondLabel)
        {
            FirstLabelInternal = firstLabel;
            SecondLabelInternal = secondLabel;
        }

        public string FirstLabel
        {
            get { return FirstLabelInternal; }
        }

        public string SecondLabel
        {
            get { return SecondLabelInternal; }
        }
    }

    public class TitlePair : INamePair
    {
        private string FirstInternal;

        private string SecondInternal;

        // Constructor
        public TitlePair(string first, string second)
        {
            FirstInternal = first;
            SecondInternal = second;
        }

        public string First
        {
            get { return FirstInternal; }
        }

        public string Second
        {
            get { return SecondInternal; }
        }
    }

    /// <summary>
    /// Two preference slots, each created as a default Preferences on first read, so neither getter
    /// returns null.
    /// </summary>
    public class HolderPair : IEntityLink
    {
        private IKeyedValue SourceInternal;

        private IKeyedValue SecondInternal;

        public IKeyedValue Source
        {
            get
            {
                if (SourceInternal == null)
                {
                    SourceInternal = new Preferences();
                }

                return SourceInternal;
            }
        }

        public IKeyedValue Second
        {
            get
            {
                if (SecondInternal == null)
                {
                    SecondInternal = new Preferences();
                }

                return SecondInternal;
            }
        }

        public HolderPair()
        {
        }
    }
}

namespace App.Calendar.Services
{
    /// <summary>
    /// A value plus two integer settings and a timestamp; GetCount reads the field that SetWidth
    /// writes, and Height reads the field that SetHeight writes.
    /// </summary>
    public class Preferences : IKeyedValue, ICounterSource
    {
        public string GetValue()
        {
            return ValueInternal;
        }

        public void SetValue(string value)
        {
            ValueInternal = value;
        }

        public int GetCount()
        {
            return ValueIndexInternal;
        }

        public void SetWidth(int value)
        {
            ValueIndexInternal = value;
        }

        public int Height
        {
            get { return RankInternal; }
        }

        public void SetHeight(int value)
        {
            RankInternal = value;
        }

        public DateTime Timestamp
        {
            get { return ValueLastModifiedInternal; }
        }

        public void SetTimestamp(DateTime value)
        {
            ValueLastModifiedInternal = value;
        }

        private string ValueInternal = StringTable.GetString23519();

        /// <summary>
        /// Both integers start at 1 and the timestamp at DateTime.MinValue until a setter or the
        /// copy constructor changes them.
        /// </summary>
        private int ValueIndexInternal = 1;

        private int RankInternal = 1;

        private DateTime ValueLastModifiedInternal = DateTime.MinValue;

        public Preferences()
        {
        }

        /// <summary>
        /// Field initializers run before this body, so any field StateCopier.CopyExtended does not
        /// copy keeps the default above.
        /// </summary>
        public Preferences(IKeyedValue source)
        {
            StateCopier.CopyExtended(source, (IKeyedValue)this);
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Item provider that forwards record creation, lookup, locking and sessions to a wrapped
    /// IDocument and remembers each record it creates in members.
    /// </summary>
    public class ListBinding : IItemProvider
    {
        internal IDocument source;

        public IList GetItems() => items;

        public void Observe(ReportRow row) { }

        public virtual void OnItemChanged(ITypeProvider dataItem)
        {
        }

        public IList<IReportable2> GetMembers() => members;

        public IList GetAttachments() => attachments;

        public virtual IDisplayTextProvider LookupMember(ITypeProvider dataItem, string ab, string ac)
        {
            return null;
        }

        private IList<IReportable2> members = new List<IReportable2>();

        private IList items = new ArrayList();
        private IList attachments = new ArrayList();

        public ListBinding(IDocument collection)
        {
            source = collection;
        }

        /// <summary>
        /// The source creates the record first; if that record is not an IReportable2 the cast
        /// throws, and members does not receive it.
        /// </summary>
        public IListItem AddRecord(INode node)
        {
            var member = source.CreateCreditNote(node);
            members.Add((IReportable2)member);
            return member;
        }

        public IFieldItem AddEntry(INode node)
        {
            var member = source.CreateDocument(node);
            members.Add((IReportable2)member);
            return member;
        }

        public IList GetRecords() => source.GetEntries();

        /// <summary>
        /// Requires the source to implement IRegistryCatalog as well, or the cast throws.
        /// </summary>
        public ITypeProvider Resolve(ITypeProvider dataItem)
        {
            return ((IRegistryCatalog)source).Find(dataItem);
        }

        /// <summary>
        /// Reads and writes the source's IsAvailable flag; ListBinding keeps no lock state of its
        /// own.
        /// </summary>
        public bool IsLocked
        {
            get => source.IsAvailable;
        }

        public void SetLocked(bool value)
        {
            source.IsAvailable = value;
        }

        /// <summary>
        /// Both CreateSession and GetContext require the source to implement IItemProvider, or the
        /// cast throws.
        /// </summary>
        public INode CreateSession()
        {
            return ((IItemProvider)source).CreateSession();
        }

        public IClock GetContext()
        {
            return ((IItemProvider)source).GetContext();
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Turns the messages a LimitApplier reports for one item into a single entry of a message list
    /// shared across calls.
    /// </summary>
    public class MessageBuilder : ISelectionHandler
    {
        public LimitApplier reporter;

        public MessageBuilder(LimitApplier reporter)
        {
            this.reporter = reporter;
        }

        /// <summary>
        /// processMessageList is created only when the reporter returns messages, so a caller that
        /// passes null still holds null afterwards if there were none.
        /// </summary>
        public void Select(ITypeProvider dataItem, ref ArrayList processMessageList)
        {
            // Starts as null so that a list exists afterwards only if ApplyTo creates one.
            ArrayList messageList = null;
            // Collect messages
            reporter.ApplyTo((IReportable2)dataItem, ref messageList);

            if (messageList != null)
            {
                if (processMessageList == null)
                {
                    processMessageList = new ArrayList();
                }
                StringBuilder commonMessage = new StringBuilder();
                // A single message uses the single-message format; any other count, including a
                // non-null empty list, takes the joined form.
                if (messageList.Count == 1)
                {
                    // One message
                    processMessageList.Add(string.Format(StringTable.SingleMessageFormat(), messageList[0]));
                }
                else
                {
                    // Two and more messages
                    commonMessage.Append(StringTable.MessageListStart());

                    bool isFirst = true;
                    // Example: messages a and b give the start text, quote, a, quote, separator,
                    // quote, b, quote, then the end text. Each element is cast to string, so a
                    // non-string message throws.
                    foreach (string message in messageList)
                    {
                        if (!isFirst)
                        {
                            commonMessage.Append(StringTable.LocalText487());
                        }

                        isFirst = false;

                        commonMessage.Append(StringTable.QuoteText());
                        commonMessage.Append(message);
                        commonMessage.Append(StringTable.QuoteText());
                    }

                    commonMessage.Append(StringTable.MessageListEnd());

                    processMessageList.Add(commonMessage.ToString());
                }
            }
        }
    }
}

namespace App.Calendar.Refresh
{
    /// <summary>
    /// Processing step whose primary source is the given document and whose secondary source is a
    /// new ItemGroup exposed as Container.
    /// </summary>
    public class ObservableGroup : ProcessingStep, IDocument, IItemProvider, IRegistryCatalog, IListProvider, IRecordFactory
    {
        public IDocument Source
        {
            get { return this.PrimarySource as IDocument; }
        }

        public ItemGroup Container
        {
            get { return this.SecondarySource as ItemGroup; }
        }

        /// <summary>
        /// The document must implement IRegistryCatalog or the cast throws; each instance gets its
        /// own new ItemGroup.
        /// </summary>
        public ObservableGroup(IDocument document)
            : base((IRegistryCatalog)document, (IRegistryCatalog)new ItemGroup())
        {
        }

        public ObservableGroup(IDocument document, ISelectionHandler handler)
            : base((IRegistryCatalog)document, (IRegistryCatalog)new ItemGroup(), handler)
        {
        }

        /// <summary>
        /// Sessions are ItemAppenders, which copy items into Source and clear Container on Reset.
        /// </summary>
        public override INode CreateSession()
        {
            return new ItemAppender(this);
        }

        /// <summary>
        /// Creation here goes to Container, not Source, so records made this way land in the
        /// private ItemGroup; ItemAppender calls Source directly.
        /// </summary>
        public IListItem CreateCreditNote(INode node)
        {
            return this.Container.CreateCreditNote(node);
        }

        public IFieldItem CreateDocument(INode node)
        {
            return this.Container.CreateDocument(node);
        }

        /// <summary>
        /// Delegates to Source, so the flag is shared with the wrapped document.
        /// </summary>
        public bool IsAvailable
        {
            get
            {
                return this.Source.IsAvailable;
            }
            set
            {
                this.Source.IsAvailable = value;
            }
        }
    }
}

namespace App.Calendar.Services
{
    internal class ItemAppender : ProcessingRunner
    {
        protected ObservableGroup GetOwner()
        {
            return this.step as ObservableGroup;
        }

        // Constructor
        public ItemAppender(ObservableGroup owner)
            : base(owner)
        {

        }

        /// <summary>
        /// Either branch creates a record in the owner's Source, copies the item's data into it,
        /// stores it in Source, attaches it and adds it to the step's codes list; only the kind of
        /// record and the copier differ.
        /// </summary>
        protected override void Process(ITypeProvider item, ref INode node)
        {
            // Example: a RecordBase or ExtendedRecord item reports typeof(RecordBase), which
            // implements IFieldItem, so it takes this branch and is copied with
            // LegalPersonSerializer.
            if (typeof(IFieldItem).IsAssignableFrom(item.GetErrorCount()))
            {
                var fieldItem = this.GetOwner().Source.CreateDocument(node);
                LegalPersonSerializer.CopyLegalPerson((IFieldItem)item, fieldItem);
                ((IRegistryCatalog)this.GetOwner().Source).Store(fieldItem);
                Attach((IListProvider)fieldItem, (IRegistryCatalog)this.GetOwner().Source);
                this.step.GetCodes().Add((object)fieldItem);
            }
            else
            {
                // Any other item is cast to IListItem, so an item reporting a type that is not an
                // IFieldItem must implement IListItem or the cast throws.
                var listItem = this.GetOwner().Source.CreateCreditNote(node);
                NaturalPersonSerializer.CopyNaturalPerson((IListItem)item, listItem);
                ((IRegistryCatalog)this.GetOwner().Source).Store(listItem);
                Attach((IListProvider)listItem, (IRegistryCatalog)this.GetOwner().Source);
                this.step.GetCodes().Add((object)listItem);
            }
        }

        /// <summary>
        /// Clears only the Container's entries; records already stored in Source and the codes list
        /// are kept.
        /// </summary>
        public override void Reset()
        {
            this.GetOwner().Container.ClearRecords();
        }
    }
}

namespace App.Lists
{
    /// <summary>
    /// Presence rules for list items, each switched by a public flag that defaults to true.
    /// </summary>
    public class ValidationRules
    {
        public bool allowEmpty = true;

        public bool requireTitle = true;

        public bool requireLabel = true;

        public bool requireCode = true;

        public bool Validate(string code, IListItem item)
        {
            // When allowEmpty is set and code differs from the empty text, the result depends only
            // on whether code equals the default code, and the item is not inspected.
            if (this.allowEmpty && code != StringTable.EmptyText())
            {
                // Two-argument string.Compare is culture-sensitive and case-sensitive, so codes
                // that differ only in case do not match.
                return string.Compare(code, StringTable.DefaultCode()) == 0;
            }

            // From here each enabled flag requires a non-null, non-empty field: requireTitle
            // checks Email, requireLabel checks Phone, requireCode checks Fax. Example with
            // defaults: an item with Email set but Phone null returns false at the Phone check,
            // and Fax is never examined.
            if (this.requireTitle && (item.Email == null || item.Email == string.Empty))
            {
                return false;
            }

            if (this.requireLabel && (item.Phone == null || item.Phone == string.Empty))
            {
                return false;
            }

            if (this.requireCode && (item.Fax == null || item.Fax == string.Empty))
            {
                return false;
            }

            return true;
        }
    }
}

namespace App.Controls
{
    /// <summary>
    /// Option set that adds two named toggles to the end of the inherited Toggles array and exposes
    /// their enabled state through get/set pairs.
    /// </summary>
    [Serializable()]
    public class ToggleOptions : OptionSet
    {
        // Constructor
        public ToggleOptions()
        {
            // Each instance makes its own toggles here, so two instances never share toggle
            // objects.
            primaryToggle = new Toggle(StringTable.PrimaryToggleName());
            secondaryToggle = new Toggle(StringTable.SecondaryToggleName());

            // Append additional toggles into the option set.
            Toggles = Toggles.Concat(new[] { primaryToggle, secondaryToggle }).ToArray();
        }

        // Copy Constructor 
        public ToggleOptions(ToggleOptions source)
            : this()
        {
            // this() runs first and appends fresh toggles, which CopyFrom then replaces with
            // clones of the source's toggles.
            CopyFrom(source);
        }

        public void CopyFrom(ToggleOptions source)
        {
            // The base copy runs before the toggles are replaced, so the replacement of the last
            // two entries acts on the array as the base copy left it; with fewer than two entries,
            // Take gets a negative count, yields nothing, and only the two clones remain.
            base.CopyFrom(source);

            primaryToggle = source.primaryToggle.Clone();
            secondaryToggle = source.secondaryToggle.Clone();
            // The clones take the places of the two toggles the constructor appended.
            Toggles = Toggles.Take(Toggles.Length - 2).Concat(new[] { primaryToggle, secondaryToggle }).ToArray();
        }

        /// <summary>
        /// XmlSerializer skips these fields; other code reaches the toggles through the Toggles
        /// array and the accessor methods below.
        /// </summary>
        [XmlIgnore()]
        public Toggle primaryToggle;

        [XmlIgnore()]
        public Toggle secondaryToggle;

        public bool GetPrimaryEnabled()
        {
            return primaryToggle.GetEnabled();
        }

        public void SetPrimaryEnabled(bool value)
        {
            primaryToggle.SetEnabled(value);
        }

        public bool GetSecondaryEnabled()
        {
            return secondaryToggle.GetEnabled();
        }

        public void SetSecondaryEnabled(bool value)
        {
            secondaryToggle.SetEnabled(value);
        }
    }

    /// <summary>
    /// Settings document serialized under the Settings XML namespace; the XmlInclude list tells
    /// XmlSerializer which derived types may appear in its members.
    /// </summary>
    [Serializable()]
    [XmlRootAttribute(Namespace = "Settings")]
    [XmlInclude(typeof(ValidationRules))]
    [XmlInclude(typeof(ToggleOptions))]
    [XmlInclude(typeof(ColumnFormat))]
    [XmlInclude(typeof(ReaderOptions))]
    public class AppSettings2 : Document2
    {
        /// <summary>
        /// Static, so every instance and NameValidator share the one list that Exported builds.
        /// </summary>
        private static ArrayList formats;

        public ValidationRules validation = new ValidationRules();

        // Constructor
        public AppSettings2()
        {
            // Options must stay a ToggleOptions, because the Options property below casts
            // base.Options back and throws InvalidCastException for any other type.
            base.Options = new ToggleOptions();
        }

        /// <summary>
        /// Serializes the inherited Groups list as a ColumnFormats element whose items are
        /// ColumnFormat; getter and setter both act on Groups.
        /// </summary>
        [XmlArray(ElementName = "ColumnFormats")]
        [XmlArrayItem(typeof(ColumnFormat))]
        public ArrayList ColumnFormats
        {
            get { return Groups; }
            set { Groups = value; }
        }

        /// <summary>
        /// new hides the base Options so XmlSerializer treats it as a ToggleOptions under the
        /// options element.
        /// </summary>
        [XmlElement("options")]
        public new ToggleOptions Options
        {
            get
            {
                return (ToggleOptions)(object)base.Options;
            }

            set
            {
                base.Options = value;
            }
        }

        /// <summary>
        /// Not serialized; every instance returns the same static list from Exported.
        /// </summary>
        [XmlIgnore()]
        public override ArrayList FormattedText
        {
            get { return Exported(); }
        }

        /// <summary>
        /// Built on the first call and returned by reference afterwards, so a change to the list is
        /// seen by every caller, NameValidator included.
        /// </summary>
        public static ArrayList Exported()
        {
            if (formats == null)
            {
                formats = new ArrayList();
                formats.Add(new ProfileFormatter());
                formats.Add(new ReportExporter());
                formats.Add(new DelimitedFormatter());
                formats.Add(new SpreadsheetExporter());
                formats.Add(new CsvFormatter());
            }

            return formats;
        }

        /// <summary>
        /// Each call returns a new, empty ColumnFormat.
        /// </summary>
        public override Rule GetRootGroup()
        {
            return new ColumnFormat();
        }

        public override void Reset()
        {
            MoveElement(DistrictAssigner.Instance, ThreePartRecognizer.Instance);
            MoveElement(TownAssigner.Instance, DistrictAssigner.Instance);
            MoveElement(DistrictAssigner.Instance, TownAssigner.Instance);
        }

        /// <summary>
        /// The cast throws InvalidCastException if the file yields some other type.
        /// </summary>
        public static AppSettings2 Load(string path)
        {
            return (AppSettings2)Document2.Load(path, typeof(AppSettings2));
        }
    }

    /// <summary>
    /// Rule whose elements render as separator-joined text; CreateParser maps a code character to a
    /// column from the field registry.
    /// </summary>
    [Serializable()]
    public class ColumnFormat : Rule
    {
        public ColumnFormat()
            : base()
        {
        }

        public ColumnFormat(string name, ArrayList elements, bool flag)
            : base(name, elements, flag)
        {
        }

        public override string ToText()
        {
            StringBuilder text = new StringBuilder();

            // Elements are cast to ITextDocument. A separator goes before an element only when the
            // text so far is non-empty, so leading elements that append nothing leave no leading
            // separator. Example: texts x, an expression element, then y give x, separator, the
            // expression's value, separator, y.
            foreach (ITextDocument element in Elements)
            {
                if (text.Length != 0)
                {
                    text.Append(StringTable.ColumnSeparator());
                }

                // Elements whose title equals the expression title append the result of
                // INamedItem.GetErrorCount instead of their Text, so they must also implement
                // INamedItem.
                if (element.Title == StringTable.ExpressionTitle())
                {
                    text.Append(((INamedItem)element).GetErrorCount());
                }
                else
                {
                    text.Append(element.Text);
                }
            }

            return text.ToString();
        }

        public override ITextDocument CreateParser(char code)
        {
            return FieldRegistry.GetRegistry().FindColumn(code);
        }
    }
}

namespace App.Lists
{
    /// <summary>
    /// Holds only a static check; the protected constructor allows subclasses but no direct
    /// construction.
    /// </summary>
    public abstract class NameValidator
    {
        /// <summary>
        /// A name is reserved when, trimmed and lower-cased, it equals the trimmed, lower-cased
        /// Code of any FileFormat in AppSettings2.Exported, or that code with ExtensionPrefix in
        /// front; other entries are skipped. Example: a format whose Code is " CSV " and the name
        /// "Csv" both normalize to "csv", so the name is reserved. A null name throws.
        /// </summary>
        public static bool IsReservedName(string name)
        {
            string normalized = name.Trim().ToLower();

            foreach (object item in AppSettings2.Exported())
            {
                if (item is FileFormat)
                {
                    string code = (item as FileFormat).Code.Trim().ToLower();
                    if (normalized == code ||
                        normalized == StringTable.ExtensionPrefix() + code)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        protected NameValidator()
        {
        }
    }
}
