/*
 * Host services for the debtor accounts tab: create, edit and delete permission checks against a
 * parent window, plus license, support date, current user and procedure data. It also opens forms
 * for bank cards, account operations, bank packet requests and EVRONO export; the first two take
 * procedure, debtor and procedure type ids and return a bool.
 */
using System;
using System.Windows.Forms;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using GARTARO.Data.CS.LivingWage.Model;

namespace GARTARO.Data.CS.Debtor.Model
{
    public interface IDebtorAccountsTabBridge
    {
        bool CheckCreateUserAccess(IWin32Window parentForm);
        bool CheckEditUserAccess(IWin32Window parentForm);
        bool CheckDeleteUserAccess(IWin32Window parentForm);
        IDebtorAccountBridge GetDebtorAccountBridge();
        string GetLicenseToken();
        DateTime GetMaxSupportDate();
        Guid GetCurrentAmaUserId();
        Guid GetCurrentManprocId();
        bool ShowDebtorBankCardsForm(Guid manprocId, Guid debtorId, Guid procedureTypeId,
            Form parentForm);
        bool ShowFormDebtorAccountOperations(Guid manprocId, Guid debtorId, Guid procedureTypeId, 
            int requestType, Form parentForm);
        void ShowFormBankPacketRequest(Form parentForm);
        void EVRONOOpenExportForm(Form parentForm, Guid manprocId);
    }
}
