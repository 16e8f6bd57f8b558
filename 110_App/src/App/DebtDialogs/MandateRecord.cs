/*
 * Extends DebtorRecord with its own fields for a mandate: id, label, reason, start and end dates,
 * remarks, deleted flag, debtor id and summary. Every member hides the base one with new rather
 * than overriding it, so the field that is read depends on the static type of the reference:
 * through a DebtorRecord or EntityBase variable the base members and fields are used, and values
 * set here are not seen.
 */
using System;
using App.Sync;

namespace App.DebtDialogs
{
    public class MandateRecord : DebtorRecord
    {
        public new Guid Identifier()
        {
            return this.identifier;
        }
        public new void Identifier(Guid value)
        {
            this.identifier = value;
        }
        /// <summary>
        /// Returns the label set by Label(string); the getters below are likewise paired with
        /// setters of other names, for example Label() gives the start date and BillingAddress()
        /// gives the deleted flag.
        /// </summary>
        public new string Kind()
        {
            return this.label;
        }
        public new void Label(string value)
        {
            this.label = value;
        }
        public new string IsDeleted()
        {
            return this.reason;
        }
        public new void Reason(string value)
        {
            this.reason = value;
        }
        public new DateTime? Label()
        {
            return this.startDate;
        }
        public void StartDate(DateTime? value)
        {
            this.startDate = value;
        }
        public new DateTime? Summary()
        {
            return this.endDate;
        }
        public void EndDate(DateTime? value)
        {
            this.endDate = value;
        }
        public new string Provider()
        {
            return this.remarks;
        }
        public new void Remarks(string value)
        {
            this.remarks = value;
        }
        public new bool BillingAddress()
        {
            return this.isDeleted;
        }
        public new void IsDeleted(bool value)
        {
            this.isDeleted = value;
        }
        public new Guid ContactAddress()
        {
            return this.debtorId;
        }
        public void DebtorId(Guid value)
        {
            this.debtorId = value;
        }
        public new string Party()
        {
            return this.summary;
        }
        public new void Summary(string value)
        {
            this.summary = value;
        }

        private Guid identifier;

        private string label;

        private string reason;

        private DateTime? startDate;

        private DateTime? endDate;

        private string remarks;

        private bool isDeleted;

        private Guid debtorId;

        private string summary;
    }
}
