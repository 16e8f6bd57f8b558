/*
 * Mutable data record with a title, code, region, label, notes, an owner and four dates, filled
 * entirely through setters. StartDate and ExpiresOn are nullable, but CreatedOn and UpdatedOn are
 * not, so the latter two always hold some DateTime even if never assigned.
 */
using System;

namespace App.Efrsb.CreditorReport
{
    public class DataRecord
    {
        public DateTime? StartDate
        {
            get { return this.startDate; }
            set { this.startDate = value; }
        }

        public string Title
        {
            get { return this.title; }
            set { this.title = value; }
        }

        /// <summary>
        /// Not nullable: a record whose CreatedOn is never set keeps DateTime.MinValue, the same
        /// for UpdatedOn.
        /// </summary>
        public DateTime CreatedOn
        {
            get { return this.createdOn; }
            set { this.createdOn = value; }
        }

        public DateTime UpdatedOn
        {
            get { return this.updatedOn; }
            set { this.updatedOn = value; }
        }

        public string Code
        {
            get { return this.code; }
            set { this.code = value; }
        }

        /// <summary>
        /// Null means no expiry recorded; nothing here requires ExpiresOn to fall after StartDate.
        /// </summary>
        public DateTime? ExpiresOn
        {
            get { return this.expiresOn; }
            set { this.expiresOn = value; }
        }

        public string Notes
        {
            get { return this.notes; }
            set { this.notes = value; }
        }

        public StudyForm Owner
        {
            get { return this.owner; }
            set { this.owner = value; }
        }

        public string Region
        {
            get { return this.region; }
            set { this.region = value; }
        }

        public string Label
        {
            get { return this.label; }
            set { this.label = value; }
        }

        /// <summary>
        /// Assigns nothing, so callers must set CreatedOn and UpdatedOn to avoid the
        /// DateTime.MinValue default.
        /// </summary>
        public DataRecord()
        {
        }

        private DateTime? startDate;

        private string title;

        private DateTime createdOn;

        private DateTime updatedOn;

        private string code;

        private DateTime? expiresOn;

        private string notes;

        private StudyForm owner;

        private string region;

        private string label;
    }
}
