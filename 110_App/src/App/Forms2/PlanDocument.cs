/*
 * Carries nine members, Entries, Scope, Title, Subtitle, Range, Owner, Status, Manager and
 * Approval, as plain read-write properties over private fields. PlanSummary has the same members
 * with the same types, yet the two are unrelated types, so neither can be assigned to the other
 * and converting means copying member by member. Nothing is initialised here, so Entries, Title
 * and Subtitle hold null until the caller sets them.
 */
using System;
using System.Xml.Serialization;
using System.Xml.Schema;
namespace App.Forms2
{
    public class PlanDocument
    {

        /// <summary>
        /// Entries starts as null rather than as an empty array, so code that reads it must handle
        /// null before iterating or reading Length.
        /// </summary>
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

        /// <summary>
        /// Status and Approval use types from the BankCards namespace, written with global:: so
        /// that lookup begins at the root namespace rather than at any nearer namespace with the
        /// same name.
        /// </summary>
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
