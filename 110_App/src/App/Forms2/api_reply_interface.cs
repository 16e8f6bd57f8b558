/*
 * Plain mutable data holders for orders, order items, notes, receipts, payments and street
 * addresses. Each keeps private backing fields behind get/set properties that store and return
 * values with no checks or conversions. Objects link by reference: an order holds a list of its
 * items, and a payment holds an account record as its counterparty, so callers build the graph by
 * setting properties in any order. Nothing is initialised here, so a new instance has null strings
 * and lists, Guid.Empty identifiers, false flags and null dates.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Xml.Serialization;

namespace App.Forms2
{
    /// <summary>
    /// Header of an order together with its lines. ReportEntry in the BankCards namespace declares
    /// the same seven members separately, so a change to one shape does not carry over to the
    /// other.
    /// </summary>
    public class OrderRecord
    {
        /// <summary>
        /// Stays Guid.Empty until a caller assigns it; no code here generates or checks an
        /// identifier.
        /// </summary>
        private Guid id;
        private string title;
        private string kind;
        private string label;
        private string note;
        private string reference;
        /// <summary>
        /// Starts null, so readers must check Items before iterating or adding. The setter stores
        /// the caller's list reference, so later changes to that list show through this order.
        /// </summary>
        private List<OrderItem> items;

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

        public List<OrderItem> Items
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
    /// <summary>
    /// One line of an order, identified by its own Guid and a stock code.
    /// </summary>
    public class OrderItem
    {
        private Guid id;
        private string sku;
        /// <summary>
        /// Quantity and price are kept as strings exactly as assigned. Any numeric parsing, culture
        /// handling or arithmetic must happen in the caller, and a value such as "2 pcs" is
        /// accepted unchanged.
        /// </summary>
        private string quantity;
        private string price;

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

        public string Sku
        {
            get
            {
                return this.sku;
            }
            set
            {
                this.sku = value;
            }
        }

        public string Quantity
        {
            get
            {
                return this.quantity;
            }
            set
            {
                this.quantity = value;
            }
        }

        public string Price
        {
            get
            {
                return this.price;
            }
            set
            {
                this.price = value;
            }
        }
    }
    /// <summary>
    /// A note with text, an author, a creation time and a separate comment; Text and Comment are
    /// independent, and neither is filled from the other.
    /// </summary>
    public class OrderNote
    {
        private string text;
        private string author;
        /// <summary>
        /// Nullable, so an unknown creation time stays null instead of becoming DateTime.MinValue,
        /// the default of a non-nullable DateTime.
        /// </summary>
        private DateTime? createdOn;
        private string comment;

        public string Text
        {
            get
            {
                return this.text;
            }
            set
            {
                this.text = value;
            }
        }

        public string Author
        {
            get
            {
                return this.author;
            }
            set
            {
                this.author = value;
            }
        }

        public DateTime? CreatedOn
        {
            get
            {
                return this.createdOn;
            }
            set
            {
                this.createdOn = value;
            }
        }

        public string Comment
        {
            get
            {
                return this.comment;
            }
            set
            {
                this.comment = value;
            }
        }
    }
    /// <summary>
    /// Receipt header fields only; it holds no reference to an order or a payment.
    /// </summary>
    public class Receipt
    {
        private string number;
        private string issuer;
        /// <summary>
        /// As with the note's creation time, null here means no issue date was set.
        /// </summary>
        private DateTime? issueDate;
        private string footer;

        public string Number
        {
            get
            {
                return this.number;
            }
            set
            {
                this.number = value;
            }
        }

        public string Issuer
        {
            get
            {
                return this.issuer;
            }
            set
            {
                this.issuer = value;
            }
        }

        public DateTime? IssueDate
        {
            get
            {
                return this.issueDate;
            }
            set
            {
                this.issueDate = value;
            }
        }

        public string Footer
        {
            get
            {
                return this.footer;
            }
            set
            {
                this.footer = value;
            }
        }
    }
    public class Payment
    {
        private string reference;
        /// <summary>
        /// Holds a reference to the counterparty object, not a copy, so edits to that account
        /// record made through any other holder are visible here.
        /// </summary>
        private AccountRecord counterparty;
        private string currency;
        private string memo;
        /// <summary>
        /// A plain bool, so an unset payment reads as not settled (false); there is no separate
        /// state for unknown.
        /// </summary>
        private bool isSettled;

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

        public AccountRecord Counterparty
        {
            get
            {
                return this.counterparty;
            }
            set
            {
                this.counterparty = value;
            }
        }

        public string Currency
        {
            get
            {
                return this.currency;
            }
            set
            {
                this.currency = value;
            }
        }

        public string Memo
        {
            get
            {
                return this.memo;
            }
            set
            {
                this.memo = value;
            }
        }

        public bool IsSettled
        {
            get
            {
                return this.isSettled;
            }
            set
            {
                this.isSettled = value;
            }
        }
    }
    /// <summary>
    /// Only two string parts of an address are held: street and city.
    /// </summary>
    public class Address2
    {
        private string street;
        private string city;

        public string Street
        {
            get
            {
                return this.street;
            }
            set
            {
                this.street = value;
            }
        }

        public string City
        {
            get
            {
                return this.city;
            }
            set
            {
                this.city = value;
            }
        }
    }
}
