using System;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    // Мост для проводок реализации объекта КМ (с обоймы)
    public interface ISaleObjectKMBridge
    {
        // истина - добавление совершено даже если обойма вернула ошибку (обойма - добавить проводку)
        // добавить проводку объекта КМ (с обоймы)
        bool AddTransactionForObjectKM(Guid manProcId, Guid debtorId, Guid object_id, bool isDebtorDebt, string infoText, string nameObject, string documentInfo, double summSale, bool inMortgagee = false);
        /// <summary>
        /// Opens the transaction form for an existing transaction row.
        /// </summary>
        void OpenAccountTransactionForm(Guid manProcId, OBVEVO.Data.AccountDS.AccountTransactionRow accountTransactionRow);
        /// <summary>
        /// Returns the user's choice from a message box with a link.
        /// </summary>
        bool OpenMessageboxWithLink();
    }
}
