/*
 * Holds an order and its items in settable properties backed by private fields whose names do not
 * match the properties: AccountId is _idDocRow, BatchId is _idWhFrom, and so on. Reference and
 * Title start as empty strings and Items starts as an empty list, so a new order has no nulls
 * there. Summary keeps a list of these orders.
 */
namespace Reports2
{
    using System;
    using System.Collections.Generic;

    internal class Order
    {
        private Guid _idDoc;
        private Guid _idDocRow;
        private string _issueNum = string.Empty;
        private string _debitorNum = string.Empty;
        private Guid _idWhFrom;
        private decimal _osttProd;
        private Guid? _idBatch;
        private byte _staterd;
        private byte _avtoroz;
        private DateTime? _dateIssue;
        private DateTime? _dateExpiry;
        private Guid? _idUnique;
        private long? _numWarantyTill;
        private long? _monthWarantyTill;
        /// <summary>
        /// This field initializer is where Items gets its first list. The setter replaces the list
        /// by reference and also accepts null.
        /// </summary>
        private List<OrderItem> _sendDocRowSnRows = new List<OrderItem>();

        public Guid Id
        {
            get => this._idDoc;
            set => this._idDoc = value;
        }

        public Guid AccountId
        {
            get => this._idDocRow;
            set => this._idDocRow = value;
        }

        public string Reference
        {
            get => this._issueNum;
            set => this._issueNum = value;
        }

        public string Title
        {
            get => this._debitorNum;
            set => this._debitorNum = value;
        }

        public Guid BatchId
        {
            get => this._idWhFrom;
            set => this._idWhFrom = value;
        }

        public decimal Value
        {
            get => this._osttProd;
            set => this._osttProd = value;
        }

        public List<OrderItem> Items
        {
            get => this._sendDocRowSnRows;
            set => this._sendDocRowSnRows = value;
        }

        /// <summary>
        /// ReturnId, ShippedOn, DueOn, ParentOrderId, Sequence and Version are nullable, so each
        /// starts as null meaning no value. BatchId, by contrast, defaults to Guid.Empty.
        /// </summary>
        public Guid? ReturnId
        {
            get => this._idBatch;
            set => this._idBatch = value;
        }

        /// <summary>
        /// Status and Channel are bytes, so they range from 0 to 255 and start at 0.
        /// </summary>
        public byte Status
        {
            get => this._staterd;
            set => this._staterd = value;
        }

        public byte Channel
        {
            get => this._avtoroz;
            set => this._avtoroz = value;
        }

        public DateTime? ShippedOn
        {
            get => this._dateIssue;
            set => this._dateIssue = value;
        }

        public DateTime? DueOn
        {
            get => this._dateExpiry;
            set => this._dateExpiry = value;
        }

        public Guid? ParentOrderId
        {
            get => this._idUnique;
            set => this._idUnique = value;
        }

        public long? Sequence
        {
            get => this._numWarantyTill;
            set => this._numWarantyTill = value;
        }

        public long? Version
        {
            get => this._monthWarantyTill;
            set => this._monthWarantyTill = value;
        }
    }
}
