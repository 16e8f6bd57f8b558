using System;

namespace Accounting
{
    /// <summary>
    /// Plain data holder; no property validates its value, and strings may be null.
    /// </summary>
    internal class LedgerEntry
    {
        /// <summary>
        /// Id-строки для привязки. 
        /// </summary>
        private System.Guid id;

        /// <summary>
        /// Наименование строчки (в случае со сметой - наименование).
        /// </summary>
        private string title;

        /// <summary>
        /// Идентификатор (в случае со сметой - шифр).
        /// </summary>
        private string description;

        /// <summary>
        /// Кол-во (в случае со сметой - количество).
        /// </summary>
        private decimal amount;

        /// <summary>
        /// Дата создания (в случае со сметой - дата изменения).
        /// </summary>
        private System.DateTime date;

        /// <summary>
        /// Id-группы рабочей силы. 
        /// </summary>
        private System.Guid ownerId;

        /// <summary>
        /// Группа рабочей силы.
        /// </summary>
        private string note;

        /// <summary>
        /// Id-строки для привязки. 
        /// </summary>
        public System.Guid Id
        {
            // Accessors store and return values as given; Guid fields default to Guid.Empty and
            // dates to DateTime.MinValue until set.
            get { return id; }
            set { id = value; }
        }

        /// <summary>
        /// Наименование строчки (в случае со сметой - наименование).
        /// </summary>
        public string Title
        {
            get { return title; }
            set { title = value; }
        }

        /// <summary>
        /// Идентификатор (в случае со сметой - шифр).
        /// </summary>
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        /// <summary>
        /// Кол-во (в случае со сметой - количество).
        /// </summary>
        public decimal Amount
        {
            // Amount is a decimal, so no rounding happens on set or get.
            get { return amount; }
            set { amount = value; }
        }

        /// <summary>
        /// Дата создания (в случае со сметой - дата изменения).
        /// </summary>
        public System.DateTime Date
        {
            get { return date; }
            set { date = value; }
        }

        /// <summary>
        /// Id-группы рабочей силы. 
        /// </summary>
        public System.Guid OwnerId
        {
            // OwnerId and Note are set independently; nothing keeps them consistent.
            get { return ownerId; }
            set { ownerId = value; }
        }

        /// <summary>
        /// Группа рабочей силы.
        /// </summary>
        public string Note
        {
            get { return note; }
            set { note = value; }
        }
    }
}
