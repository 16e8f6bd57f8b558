/*
 * Holds one report row: an integer key and a string key plus a title, amount, issue date and
 * total, each behind a get/set method pair.
 */
namespace App.Views2
{
	using global::Accounting;

	public class ReportItem : EntityBase
    {
        private int _departmentId;
        private string _sectionName;
        private string _addFieldName;
        private decimal _addFieldValue;
        private System.DateTime _dateReg;
        private decimal _count;

        /// <summary>
        /// Hides EntityBase.GetEntityId with an int, so code holding an EntityBase reference still
        /// gets the base Guid and not this value; GetParentId is hidden the same way.
        /// </summary>
        public new int GetEntityId() { return _departmentId; }
        public void SetPosition(int value) { _departmentId = value; }

        public new string GetParentId() { return _sectionName; }
        public void SetCode(string value) { _sectionName = value; }

        public string GetTitle() { return _addFieldName; }
        public void SetTitle(string value) { _addFieldName = value; }

        public decimal GetAmount() { return _addFieldValue; }
        public void SetAmount(decimal value) { _addFieldValue = value; }

        public System.DateTime GetIssuedOn() { return _dateReg; }
        public void SetIssuedOn(System.DateTime value) { _dateReg = value; }

        public decimal GetTotal() { return _count; }
        public void SetTotal(decimal value) { _count = value; }
    }
}
