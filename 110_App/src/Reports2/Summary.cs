/*
 * Groups a list of orders with two byte codes and three decimal amounts, each property reading and
 * writing a private field whose name differs from it. Nothing here computes Subtotal, Tax or
 * Discount from Orders, so any link between them is up to the code that fills the object. With no
 * constructor, Orders stays null until it is assigned.
 */
namespace Reports2
{
    using System.Collections.Generic;

    internal class Summary
    {
        private byte _table_id;
        private byte _act_id;
        private List<Order> _sendDocRows;
        private decimal _new_issued_total_value;
        private decimal _old_issued_total_value;
        private decimal _total_value;

        public byte Code
        {
            get => this._table_id;
            set => this._table_id = value;
        }

        public byte Level
        {
            get => this._act_id;
            set => this._act_id = value;
        }

        public List<Order> Orders
        {
            get => this._sendDocRows;
            set => this._sendDocRows = value;
        }

        public decimal Subtotal
        {
            get => this._new_issued_total_value;
            set => this._new_issued_total_value = value;
        }

        public decimal Tax
        {
            get => this._old_issued_total_value;
            set => this._old_issued_total_value = value;
        }

        public decimal Discount
        {
            get => this._total_value;
            set => this._total_value = value;
        }
    }
}
