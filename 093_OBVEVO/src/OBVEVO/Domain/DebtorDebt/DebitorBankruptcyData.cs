using System;

namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Банкротство - Реесто - СРО
    /// </summary>
    public class DebitorBankruptcyData
    {
        /// <summary>
        /// Статус банкрот
        /// </summary>
        public String BankruptStatus
        {
            get;
            set;
        }

        /// <summary>
        /// Номер дела
        /// </summary>
        public String CaseNumber
        {
            get;
            set;
        }

        /// <summary>
        /// Это уже включена на отправку в реестр
        /// </summary>
        public Boolean IsIncludeInRegistrySend
        {
            // The flag and the date below are stored separately, so nothing ties a true flag to a
            // filled date; callers must set both.
            get;
            set;
        }

        /// <summary>
        /// включена на отправку в реестр
        /// </summary>
        public String IncludeInRegistrySendDate
        {
            // Kept as a string, so no date format is enforced here and an unset value stays null.
            get;
            set;
        }

        /// <summary>
        /// Примечание
        /// </summary>
        public String Notes
        {
            get;
            set;
        }
    }
}
