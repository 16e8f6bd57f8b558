using System;

namespace OBVEVO.Domain.Debtor.Worker
{
    /// <summary>
    /// An employee of the debtor. The INN, SNILS and bank details are kept so the record can be
    /// restored if the employee is dismissed.
    /// </summary>
    public class DebtorWorker
    {
        public string LastName { get; set; }
    
        public string FirstName { get; set; }

        public string MiddleName { get; set; }

        /// <summary>
        /// A DateTime value type, never null. An unset date holds DateTime.MinValue.
        /// </summary>
        public DateTime DateNotification { get; set; }

        /// <summary>
        /// Like DateNotification, this holds DateTime.MinValue when not set.
        /// </summary>
        public DateTime OrderDate { get; set; }

        public string Position { get; set; }

        public bool IsFired { get; set; }

        public bool IsAssemblyMember { get; set; }

        /// <summary>
        /// Строковый код документа, удостоверящего личность
        /// </summary>
        public string DocumentType { get; set; }

        /// <summary>
        /// Holds DateTime.MinValue when the document date is unknown.
        /// </summary>
        public DateTime DocumentGivenDate { get; set; }

        public string DocumentGivenBy { get; set; }

        public string DocumentCode { get; set; }

        public string DocumentNumber { get; set; }

        public string DocumentSeries { get; set; }
        /// <summary>
        /// Адрес проживания
        /// </summary>
        public string Address { get; set; }

        public string Phone { get; set; }

        /// <summary>
        /// ИНН работника (для восстановления в случае увольнения)
        /// </summary>
        public string INN { get; set; }

        /// <summary>
        /// СНИЛС работника (для восстановления в случае увольнения)
        /// </summary>
        public string SNILS { get; set; }

        /// <summary>
        /// Реквизиты счета работника (для восстановления в случае увольнения)
        /// </summary>
        public string BankDetails { get; set; }
    }
}
