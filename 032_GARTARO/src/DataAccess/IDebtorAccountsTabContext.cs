using System;
using System.Data;
using System.Windows.Forms;
using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Data;

namespace DataAccess
{
    /// <summary>
    /// The debtor accounts tab as its menu, dialogs and handlers see it (UCDebtorAccountsTab):
    /// the connection, the procedure and debtor, the accounts and their banks, and the program's bridge.
    /// </summary>
    public interface IDebtorAccountsTabContext
    {
        IDbConnection Conn { get; }
        Guid ManprocId { get; }
        Guid DebtorId { get; }
        Guid ProcedureType { get; }
        IDebtorAccountsTabBridge TabBridge { get; }
        DeptorAccountDS DebtorAccountDS { get; set; }
        ContactDS BankContactDS { get; set; }
        Form ParentForm { get; }
    }
}
