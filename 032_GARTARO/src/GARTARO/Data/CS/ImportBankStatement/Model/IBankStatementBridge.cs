using System;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ImportBankStatement.Model
{
    /// <summary>
    /// What the bank statement import needs from the main program (132's ContactLookupBridge, 140's
    /// BankStatementBridge): a contact's card to look at, a new or chosen contact, and the edition.
    /// </summary>
    public interface IBankStatementBridge
    {
        void OpenContactFormReadOnly(Guid contactId, Form owner = null);
        Guid OpenContactForm();
        bool IsEnterprise();
    }
}
