/*
 * Holds one worker record as plain settable properties with no logic: name, dates, position,
 * status flags, identity document, contacts, tax numbers and bank details.
 */
using System;

namespace OBVEVO.Domain.Debtor.Worker
{
    /// <summary>
    /// Справочник "Работник"
    /// </summary>
    public class DebtorWorker
    {
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
		/// <summary>
		/// Not nullable, so an unset date reads as DateTime.MinValue rather than null; OrderDate
		/// and DocumentGivenDate behave the same.
		/// </summary>
		public DateTime DateNotification { get; set; }
        public DateTime OrderDate { get; set; }
		public string Position { get; set; }
		public bool IsFired { get; set; }
		public bool IsAssemblyMember { get; set; }
		public string DocumentType { get; set; }
		public DateTime DocumentGivenDate { get; set; }
		public string DocumentGivenBy { get; set; }
        public string DocumentCode { get; set; }
        public string DocumentNumber { get; set; }
        public string DocumentSeries { get; set; }
        public string Address { get; set; }
        public string Phone { get; set; }
        public string INN { get; set; }
        public string SNILS { get; set; }
        public string BankDetails { get; set; }
    }
}
