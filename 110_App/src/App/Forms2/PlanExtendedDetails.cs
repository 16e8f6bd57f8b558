/*
 * Holds the same fourteen members as PlanDetails, with matching names and types, plus a bool
 * IsLocked, all as plain read-write properties over private fields. The class does not derive from
 * PlanDetails, so a PlanDetails value cannot stand in for it, and data must be copied across
 * property by property, with IsLocked set separately. String and array fields start as null and
 * IsLocked starts as false. Getters hand back the stored arrays themselves, so arrays read from
 * Groups, Targets, Entries or Archive are shared with the caller, not copied.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class PlanExtendedDetails
    {

        private global::Reports2.OrderLinks identity;
        public global::Reports2.OrderLinks Identity
        {
            get
            {
                return this.identity;
            }
            set
            {
                this.identity = value;
            }
        }

        /// <summary>
        /// Groups and Targets are arrays whose lengths are set by whoever assigns them; nothing
        /// here checks that they line up with each other or with Entries.
        /// </summary>
        private global::BankCards.LabelPair[] groups;
        public global::BankCards.LabelPair[] Groups
        {
            get
            {
                return this.groups;
            }
            set
            {
                this.groups = value;
            }
        }

        private global::BankCards.RequestOptions[] targets;
        public global::BankCards.RequestOptions[] Targets
        {
            get
            {
                return this.targets;
            }
            set
            {
                this.targets = value;
            }
        }

        private MeasureEntry[] entries;
        public MeasureEntry[] Entries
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

        /// <summary>
        /// Archive is held apart from Entries, and arrays have a fixed length, so moving an entry
        /// from one to the other means assigning a new array to each property.
        /// </summary>
        private MeasureEntry[] archive;
        public MeasureEntry[] Archive
        {
            get
            {
                return this.archive;
            }
            set
            {
                this.archive = value;
            }
        }

        private PaymentSet scope;
        public PaymentSet Scope
        {
            get
            {
                return this.scope;
            }
            set
            {
                this.scope = value;
            }
        }

        private string title;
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

        private string subtitle;
        public string Subtitle
        {
            get
            {
                return this.subtitle;
            }
            set
            {
                this.subtitle = value;
            }
        }

        private ReceiptGroup range;
        public ReceiptGroup Range
        {
            get
            {
                return this.range;
            }
            set
            {
                this.range = value;
            }
        }

        private BankList owner;
        public BankList Owner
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

        private global::BankCards.TransferPair status;
        public global::BankCards.TransferPair Status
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

        private EntryList manager;
        public EntryList Manager
        {
            get
            {
                return this.manager;
            }
            set
            {
                this.manager = value;
            }
        }

        private global::BankCards.CardBatch cycle;
        public global::BankCards.CardBatch Cycle
        {
            get
            {
                return this.cycle;
            }
            set
            {
                this.cycle = value;
            }
        }

        /// <summary>
        /// IsLocked is only stored: no setter in this class reads it, so while it is true every
        /// other property can still be changed.
        /// </summary>
        private bool isLocked;
        public bool IsLocked
        {
            get
            {
                return this.isLocked;
            }
            // Assigning false after true simply clears the flag; nothing here checks who changes
            // it or when.
            set
            {
                this.isLocked = value;
            }
        }

        private global::BankCards.ActionList approval;
        public global::BankCards.ActionList Approval
        {
            get
            {
                return this.approval;
            }
            set
            {
                this.approval = value;
            }
        }
    }
}
