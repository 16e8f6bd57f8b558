/*
 * Holds one invoice line in settable properties, each backed by a private field whose name differs
 * from the property. A new line has Guid.Empty ids, a null DiscountId, an Amount of 0 and
 * DateTime.MinValue for AddedOn until they are set.
 */
namespace Reports2
{
    using System;

    internal class InvoiceLine
    {
        private Guid _idDoc;
        private Guid _idDocRow;
        private Guid? _rowIdDoc;
        private DateTime _deliveryDate;
        private decimal _defaultCount;

        public Guid Id
        {
            get => this._idDoc;
            set => this._idDoc = value;
        }

        public Guid ProductId
        {
            get => this._idDocRow;
            set => this._idDocRow = value;
        }

        public Guid? DiscountId
        {
            get => this._rowIdDoc;
            set => this._rowIdDoc = value;
        }

        public DateTime AddedOn
        {
            get => this._deliveryDate;
            set => this._deliveryDate = value;
        }

        public decimal Amount
        {
            get => this._defaultCount;
            set => this._defaultCount = value;
        }
    }
}
