/*
 * Carries the same nine members as PlanDocument, Entries, Scope, Title, Subtitle, Range, Owner,
 * Status, Manager and Approval, with identical types, as plain read-write properties over private
 * fields. The two classes are unrelated types, so neither can be assigned or cast to the other,
 * and converting means copying each property in turn. Nothing here validates a member or derives
 * one member from another.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class PlanSummary
    {

        private MeasureEntry[] entries;
        public MeasureEntry[] Entries
        {
            get
            {
                return this.entries;
            }
            // Storing the array keeps the caller's reference, so this summary and any other object
            // given the same array see each other's changes to its elements.
            set
            {
                this.entries = value;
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

        /// <summary>
        /// Title and Subtitle are stored exactly as given, so null, empty and whitespace-only
        /// strings are all kept and passed on to whatever reads them.
        /// </summary>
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
