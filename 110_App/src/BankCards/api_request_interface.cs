/*
 * Data holders for card and bank requests and responses. They cover connection options, batches of
 * card groups with their payments, card details with fixed serialized element names, statements
 * built from lines, transfers between two groups, and a report root with entries and orders. Every
 * type keeps private fields behind get/set properties with no validation, so values pass through
 * unchanged. Several types reuse classes from App.Forms2, such as account records, payments, order
 * records, order items and contact pairs, so one object graph spans both namespaces. Only CardInfo
 * carries serializer attributes; the other types serialize under their C# property names.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Xml;
using System.Xml.Serialization;

namespace BankCards
{
    /// <summary>
    /// Connection settings for a request. Nothing here combines the host, credentials and SSL flag,
    /// or checks that they are present or fit together.
    /// </summary>
    public class RequestOptions
    {
        private string host;
        private string userName;
        /// <summary>
        /// Defaults to false, so SSL stays off unless a caller sets it.
        /// </summary>
        private bool useSsl;
        /// <summary>
        /// The password is held and returned as an ordinary string exactly as assigned; this class
        /// neither masks nor transforms it.
        /// </summary>
        private string password;

        public string Host
        {
            get
            {
                return this.host;
            }
            set
            {
                this.host = value;
            }
        }

        public string UserName
        {
            get
            {
                return this.userName;
            }
            set
            {
                this.userName = value;
            }
        }

        public bool UseSsl
        {
            get
            {
                return this.useSsl;
            }
            set
            {
                this.useSsl = value;
            }
        }

        public string Password
        {
            get
            {
                return this.password;
            }
            set
            {
                this.password = value;
            }
        }
    }
    /// <summary>
    /// Card groups under one owner. Each CardGroup also has its own Owner, and nothing here keeps
    /// the batch owner and the group owners the same.
    /// </summary>
    public class CardBatch
    {
        private List<CardGroup> cards;
        private global::App.Forms2.AccountRecord owner;

        public List<CardGroup> Cards
        {
            get
            {
                return this.cards;
            }
            set
            {
                this.cards = value;
            }
        }

        public global::App.Forms2.AccountRecord Owner
        {
            get
            {
                return this.owner;
            }
            set
            {
                this.owner = value;
            }
        }
    }
    /// <summary>
    /// Reply envelope: an array of order infos plus code, message, status and timestamp, all kept
    /// as strings.
    /// </summary>
    public class ResponseBody
    {
        /// <summary>
        /// An array rather than a list, so its length is fixed once assigned; it is null until set.
        /// </summary>
        private global::App.Forms2.OrderInfo[] items;
        private string code;
        private string message;
        private string status;
        /// <summary>
        /// The timestamp stays a string, so no date parsing or time-zone handling happens on this
        /// type.
        /// </summary>
        private string timestamp;

        public global::App.Forms2.OrderInfo[] Items
        {
            get
            {
                return this.items;
            }
            set
            {
                this.items = value;
            }
        }

        public string Code
        {
            get
            {
                return this.code;
            }
            set
            {
                this.code = value;
            }
        }

        public string Message
        {
            get
            {
                return this.message;
            }
            set
            {
                this.message = value;
            }
        }

        public string Status
        {
            get
            {
                return this.status;
            }
            set
            {
                this.status = value;
            }
        }

        public string Timestamp
        {
            get
            {
                return this.timestamp;
            }
            set
            {
                this.timestamp = value;
            }
        }
    }
    /// <summary>
    /// A named action with a free-text description. ActionList does not require names to be unique.
    /// </summary>
    public class ActionInfo
    {
        private string name;
        private string description;

        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        public string Description
        {
            get
            {
                return this.description;
            }
            set
            {
                this.description = value;
            }
        }
    }
    /// <summary>
    /// Wraps the actions in their own object, so serialized output nests the list under an Actions
    /// member rather than producing a bare array.
    /// </summary>
    public class ActionList
    {
        private List<ActionInfo> actions;

        public List<ActionInfo> Actions
        {
            get
            {
                return this.actions;
            }
            set
            {
                this.actions = value;
            }
        }
    }
    /// <summary>
    /// Card and bank details whose JSON and XML element names are fixed by attributes. Renaming a
    /// C# property does not change the wire format for Newtonsoft.Json or XmlSerializer, while
    /// changing an attribute string does.
    /// </summary>
    public class CardInfo
    {
        private string bankName;
        private string bankAddress;
        private string cardNumber;
        private string expiryDate;
        /// <summary>
        /// Card actions and their result are single strings, not lists; any structure inside them
        /// is left to whoever fills them.
        /// </summary>
        private string cardActions;
        private string actionResult;
        private global::AppointmentSync.ParticipantKind status;
        /// <summary>
        /// Nullable, so a missing reference date stays null instead of taking DateTime's default.
        /// </summary>
        private DateTime? referenceDate;

        /// <summary>
        /// Both attributes carry the same name here. Changing only one makes the JSON and XML names
        /// for this field differ. An input element whose name does not match leaves the property
        /// null after deserialization.
        /// </summary>
        [JsonProperty("Наименование_банка")]
        [XmlElement("Наименование_банка")]
        public string BankName
        {
            get
            {
                return this.bankName;
            }
            set
            {
                this.bankName = value;
            }
        }

        [JsonProperty("Адрес_банка")]
        [XmlElement("Адрес_банка")]
        public string BankAddress
        {
            get
            {
                return this.bankAddress;
            }
            set
            {
                this.bankAddress = value;
            }
        }

        [JsonProperty("Номер_карты")]
        [XmlElement("Номер_карты")]
        public string CardNumber
        {
            get
            {
                return this.cardNumber;
            }
            set
            {
                this.cardNumber = value;
            }
        }

        [JsonProperty("Срок_действия")]
        [XmlElement("Срок_действия")]
        public string ExpiryDate
        {
            get
            {
                return this.expiryDate;
            }
            set
            {
                this.expiryDate = value;
            }
        }

        [JsonProperty("Действия_по_карте")]
        [XmlElement("Действия_по_карте")]
        public string CardActions
        {
            get
            {
                return this.cardActions;
            }
            set
            {
                this.cardActions = value;
            }
        }

        [JsonProperty("Результат_действий")]
        [XmlElement("Результат_действий")]
        public string ActionResult
        {
            get
            {
                return this.actionResult;
            }
            set
            {
                this.actionResult = value;
            }
        }

        /// <summary>
        /// Status and ReferenceDate have no attributes, so they are written under their C# names,
        /// unlike the other members of this class.
        /// </summary>
        public global::AppointmentSync.ParticipantKind Status
        {
            get
            {
                return this.status;
            }
            set
            {
                this.status = value;
            }
        }

        public DateTime? ReferenceDate
        {
            get
            {
                return this.referenceDate;
            }
            set
            {
                this.referenceDate = value;
            }
        }
    }
    /// <summary>
    /// A titled set of payments for one owner. Payments starts null, and the setter keeps the
    /// caller's list reference.
    /// </summary>
    public class CardGroup
    {
        private string title;
        private global::App.Forms2.AccountRecord owner;
        private List<global::App.Forms2.Payment> payments;

        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        public global::App.Forms2.AccountRecord Owner
        {
            get
            {
                return this.owner;
            }
            set
            {
                this.owner = value;
            }
        }

        public List<global::App.Forms2.Payment> Payments
        {
            get
            {
                return this.payments;
            }
            set
            {
                this.payments = value;
            }
        }
    }
    /// <summary>
    /// A labelled block of statement lines with a balance and a count.
    /// </summary>
    public class StatementBlock
    {
        private string label;
        private global::App.Forms2.ContactPair balance;
        /// <summary>
        /// Count is stored separately and is not computed from Lines, so code that adds or removes
        /// lines must update it itself. For example, assigning a list of three lines leaves Count
        /// at 0 until it is set.
        /// </summary>
        private int count;
        private List<StatementLine> lines;

        public string Label
        {
            get
            {
                return this.label;
            }
            set
            {
                this.label = value;
            }
        }

        /// <summary>
        /// The balance is stored as given and is not derived from the line amounts, so it can
        /// disagree with them unless the caller keeps them in step.
        /// </summary>
        public global::App.Forms2.ContactPair Balance
        {
            get
            {
                return this.balance;
            }
            set
            {
                this.balance = value;
            }
        }

        public int Count
        {
            get
            {
                return this.count;
            }
            set
            {
                this.count = value;
            }
        }

        public List<StatementLine> Lines
        {
            get
            {
                return this.lines;
            }
            set
            {
                this.lines = value;
            }
        }
    }
    /// <summary>
    /// One statement line: a description, an amount and a position.
    /// </summary>
    public class StatementLine
    {
        private string description;
        private global::App.Forms2.ContactPair amount;
        /// <summary>
        /// Defaults to 0; nothing here assigns sequence numbers or keeps them unique or ordered
        /// within a block.
        /// </summary>
        private int sequence;

        public string Description
        {
            get
            {
                return this.description;
            }
            set
            {
                this.description = value;
            }
        }

        public global::App.Forms2.ContactPair Amount
        {
            get
            {
                return this.amount;
            }
            set
            {
                this.amount = value;
            }
        }

        public int Sequence
        {
            get
            {
                return this.sequence;
            }
            set
            {
                this.sequence = value;
            }
        }
    }
    /// <summary>
    /// Two creditor groups with an amount on each side. The amounts are held independently, so
    /// nothing here checks that they agree or that source and target differ.
    /// </summary>
    public class TransferPair
    {
        private CreditorGroup source;
        private CreditorGroup target;
        private global::App.Forms2.ContactPair sourceAmount;
        private global::App.Forms2.ContactPair targetAmount;

        public CreditorGroup Source
        {
            get
            {
                return this.source;
            }
            set
            {
                this.source = value;
            }
        }

        public CreditorGroup Target
        {
            get
            {
                return this.target;
            }
            set
            {
                this.target = value;
            }
        }

        public global::App.Forms2.ContactPair SourceAmount
        {
            get
            {
                return this.sourceAmount;
            }
            set
            {
                this.sourceAmount = value;
            }
        }

        public global::App.Forms2.ContactPair TargetAmount
        {
            get
            {
                return this.targetAmount;
            }
            set
            {
                this.targetAmount = value;
            }
        }
    }
    /// <summary>
    /// Top level of a report, holding two independent lists, entries and orders, each null until
    /// set.
    /// </summary>
    public class ReportRoot
    {
        private List<ReportEntry> entries;
        private List<global::App.Forms2.OrderRecord> orders;

        public List<ReportEntry> Entries
        {
            get
            {
                return this.entries;
            }
            set
            {
                this.entries = value;
            }
        }

        public List<global::App.Forms2.OrderRecord> Orders
        {
            get
            {
                return this.orders;
            }
            set
            {
                this.orders = value;
            }
        }
    }
    /// <summary>
    /// Same seven members and types as OrderRecord, declared separately. Converting between them
    /// means copying each property, and assigning Items directly shares the same list instance
    /// between both objects.
    /// </summary>
    public class ReportEntry
    {
        private Guid id;
        private string title;
        private string kind;
        private string label;
        private string note;
        private string reference;
        private List<global::App.Forms2.OrderItem> items;

        public Guid Id
        {
            get
            {
                return this.id;
            }
            set
            {
                this.id = value;
            }
        }

        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        public string Kind
        {
            get
            {
                return this.kind;
            }
            set
            {
                this.kind = value;
            }
        }

        public string Label
        {
            get
            {
                return this.label;
            }
            set
            {
                this.label = value;
            }
        }

        public string Note
        {
            get
            {
                return this.note;
            }
            set
            {
                this.note = value;
            }
        }

        public string Reference
        {
            get
            {
                return this.reference;
            }
            set
            {
                this.reference = value;
            }
        }

        public List<global::App.Forms2.OrderItem> Items
        {
            get
            {
                return this.items;
            }
            set
            {
                this.items = value;
            }
        }
    }
}
