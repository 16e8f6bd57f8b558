/*
 * Data access for a debtor's accounts tab: fills a ContactDS with bank contacts by debtor or
 * contact id, reads a procedure type and returns per-account counts.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Data;

namespace GARTARO.Data.CS.Debtor.DAO
{
    public interface IDebtorAccountsTabDAO
    {
        void FillDebtorAccountBanks(Guid debtorId, ContactDS bankContactDS);
        void FillDebtorAccountBanksByContactId(Guid contactId, ContactDS bankContactDS);
        Guid GetProcedureType(Guid manprocId);
        Dictionary<Guid, int> GetDebtorAccountsAndAccountTransactionCounts(Guid deptorId);
    }
}
