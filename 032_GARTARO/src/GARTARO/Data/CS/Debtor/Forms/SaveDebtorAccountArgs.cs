using GARTARO.Domain.Debtor.BankAccount;
using System;

namespace GARTARO.Data.CS.Debtor.Forms
{
    /// <summary>
    /// Аргументы для сохранения банковского счёта должника
    /// </summary>
    public class SaveDebtorAccountArgs : EventArgs
    {
        /// <summary>
        /// Модель для сохранения в БД.
        /// </summary>
        DebtorBankAccount data;

        /// <summary>
        /// Признак сохранения новой записи.
        /// </summary>
        bool isNew;

        /// <summary>
        /// Модель для сохранения в БД.
        /// </summary>
        public DebtorBankAccount Data { get { return data; } }

        /// <summary>
        /// Признак сохранения новой записи.
        /// </summary>
        public bool IsNew { get { return isNew; } }
        /// <summary>
        /// The flag is carried alongside the model so the handler can choose between inserting a
        /// new account and updating an existing one.
        /// </summary>
        public SaveDebtorAccountArgs(DebtorBankAccount data, bool isNew)
        {
            this.isNew = isNew;
            this.data = data;
        }
    }
}
