/*
 * Mutable record of one shipment: a kind, a status, dates, carrier and tracking details, weight,
 * insurance and a comment, all set freely through properties. Kind can be turned into text with
 * GetDescription and Status with GetName, since both are enums with those extensions. Nullable
 * members use null to mean the value was never recorded.
 */
using System;

namespace App.Calendar2
{
    public class Shipment
    {
        /// <summary>
        /// Defaults to the NoticeKind value 0 because the constructor assigns nothing.
        /// </summary>
        public NoticeKind Kind
        {
            get { return this.kind; }
            set { this.kind = value; }
        }

        public string Reference
        {
            get { return this.reference; }
            set { this.reference = value; }
        }

        /// <summary>
        /// ShippedOn, PromisedOn and DeliveredOn are independent: no order between them is enforced
        /// here, so a delivery date earlier than the shipping date is accepted.
        /// </summary>
        public DateTime? ShippedOn
        {
            get { return this.shippedOn; }
            set { this.shippedOn = value; }
        }

        public ManagerRole Status
        {
            get { return this.status; }
            set { this.status = value; }
        }

        public DateTime? DeliveredOn
        {
            get { return this.deliveredOn; }
            set { this.deliveredOn = value; }
        }

        public string Carrier
        {
            get { return this.carrier; }
            set { this.carrier = value; }
        }

        public string TrackingNumber
        {
            get { return this.trackingNumber; }
            set { this.trackingNumber = value; }
        }

        /// <summary>
        /// Null means no weight recorded; any decimal, including zero or a negative value, is
        /// stored as given.
        /// </summary>
        public decimal? Weight
        {
            get { return this.weight; }
            set { this.weight = value; }
        }

        public DateTime? PromisedOn
        {
            get { return this.promisedOn; }
            set { this.promisedOn = value; }
        }

        /// <summary>
        /// Three states: true, false, and null for not known.
        /// </summary>
        public bool? IsInsured
        {
            get { return this.isInsured; }
            set { this.isInsured = value; }
        }

        public string Comment
        {
            get { return this.comment; }
            set { this.comment = value; }
        }

        /// <summary>
        /// Sets no field, so strings and nullable members start as null and Kind and Status start
        /// at 0.
        /// </summary>
        public Shipment()
        {
        }

        private NoticeKind kind;

        private string reference;

        private DateTime? shippedOn;

        private ManagerRole status;

        private DateTime? deliveredOn;

        private string carrier;

        private string trackingNumber;

        private decimal? weight;

        private DateTime? promisedOn;

        private bool? isInsured;

        private string comment;
    }
}
