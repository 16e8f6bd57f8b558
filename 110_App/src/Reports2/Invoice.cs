/*
 * Holds an invoice and its lines as plain settable properties. Each property reads and writes one
 * private field, but the field names do not follow the property names: Id is stored in _idType,
 * CustomerId in _idDefaultDoc, and so on. Check the getter before changing a field.
 */
namespace Reports2
{
    using System;
    using System.Collections.Generic;

    internal class Invoice
    {
        private Guid _idType;
        private Guid _idDefaultDoc;
        private string _defaultDocNum;
        private string _defaultDebitorNum;
        private string _defaultCompanyTitle;
        private decimal _defaultSumma;
        private string _defaultComment;
        private byte _defaultState;
        private DateTime _defaultDatePost;
        private List<InvoiceLine> _defaultDocRows;
        private Guid? _idNumerator;

        public Guid Id
        {
            get => this._idType;
            set => this._idType = value;
        }

        public Guid CustomerId
        {
            get => this._idDefaultDoc;
            set => this._idDefaultDoc = value;
        }

        public string Number
        {
            get => this._defaultDocNum;
            set => this._defaultDocNum = value;
        }

        public string Status
        {
            get => this._defaultDebitorNum;
            set => this._defaultDebitorNum = value;
        }

        public string Notes
        {
            get => this._defaultCompanyTitle;
            set => this._defaultCompanyTitle = value;
        }

        public decimal Total
        {
            get => this._defaultSumma;
            set => this._defaultSumma = value;
        }

        public string Currency
        {
            get => this._defaultComment;
            set => this._defaultComment = value;
        }

        public byte Kind
        {
            get => this._defaultState;
            set => this._defaultState = value;
        }

        public DateTime IssuedOn
        {
            get => this._defaultDatePost;
            set => this._defaultDatePost = value;
        }

        /// <summary>
        /// The constructor starts Lines as an empty list. The setter accepts any list, including
        /// null, and stores that reference as given.
        /// </summary>
        public List<InvoiceLine> Lines
        {
            get => this._defaultDocRows;
            set => this._defaultDocRows = value;
        }

        public Guid? ParentId
        {
            get => this._idNumerator;
            set => this._idNumerator = value;
        }

        /// <summary>
        /// Only Lines is initialized here. Strings stay null, Guids stay Guid.Empty, ParentId stays
        /// null, Kind stays 0 and IssuedOn stays DateTime.MinValue until a caller sets them.
        /// </summary>
        public Invoice() => 
            this.Lines = new List<InvoiceLine>();
    }
}
