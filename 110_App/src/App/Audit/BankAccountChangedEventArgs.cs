using System;
using GARTARO.Domain.Debtor.BankAccount;

namespace App.Audit
{
    /// <summary>
    /// Содержит аргументы события изменения банковского счета.
    /// </summary>
    public class BankAccountChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Банковский счет.
        /// </summary>
        private DebtorBankAccount _bankAccount;

        /// <summary>
        /// Был ли создан банковский счет.
        /// </summary>
        private bool _wasBankAccountCreated;

        /// <summary>
        /// Возвращает банковский счет.
        /// </summary>
        /// <returns>Банковский счет.</returns>
        public DebtorBankAccount GetAccount()
        {
            // The account as it was when the Saved event was raised. The dialog keeps using the
            // same object afterwards.
            return _bankAccount;
        }

        /// <summary>
        /// Возвращает признак, был ли создан банковский счет.
        /// </summary>
        /// <returns>Признак, был ли создан банковский счет.</returns>
        public bool IsSaved()
        {
            // Holds the flag passed as wasBankAccountCreated. The dialog computes it before
            // saving: true when the account had no row in the set.
            return _wasBankAccountCreated;
        }

        /// <summary>
        /// Инициализирует новый экземпляр класса <see cref="BankAccountChangedEventArgs"/>.
        /// </summary>
        /// <param name="bankAccount">Банковский счет.</param>
        /// <param name="wasBankAccountCreated">Был ли создан банковский счет.</param>
        public BankAccountChangedEventArgs(DebtorBankAccount bankAccount, bool wasBankAccountCreated)
        {
            _wasBankAccountCreated = wasBankAccountCreated;
            _bankAccount = bankAccount;
        }
    }
}
