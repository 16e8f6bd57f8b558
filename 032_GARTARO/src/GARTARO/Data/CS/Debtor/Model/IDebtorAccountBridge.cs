/*
 * Host calls for a debtor account: open a bank contact card, send statistics, and query
 * GetProcedureIsPhysical.
 */
using System;
using Interop.Datamart;
using OBVEVO.Domain.Bank;

namespace GARTARO.Data.CS.Debtor.Model
{
    public interface IDebtorAccountBridge
    {
        BankInfo OpenBankContactProps(Guid bancContactId);
        void SendDatamartStatistics(DMStatisticSections section);
        void SendGoogleAnalitics(string googleAnalyticsAction);
        bool GetProcedureIsPhysical(Guid manprocId);
    }
}
