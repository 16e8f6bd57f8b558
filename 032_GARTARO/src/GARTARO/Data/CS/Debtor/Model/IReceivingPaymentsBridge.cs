/*
 * Carries host dependencies into the receiving payments code: bank and receiver editors, the mass
 * repayment bridge, an ownership check, the owner window, the debtor save action and the lite
 * version flag.
 */
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Debtor.ReceivingPayments;
using System;
using System.Windows.Forms;
using GARTARO.Data.CS.LivingWage.Model;


namespace GARTARO.Data.CS.Debtor.Model
{
    // Мост для транзита зависимости в AMA.Data.CS
    public interface IReceivingPaymentsBridge
    {
        BankInfo EditBank(BankInfo bank);
        PaymentReceiver EdiReceiver(Guid? receiverId = null);
        IMassiveRepaymentBridge GetMassiveRepaymentBridge();
        bool CheckIsOwnerRecursive();
        IWin32Window OwnerWindow { get; }
        Action SaveDebtorMethod { get; }
        bool IsLiteVersion { get; }

    }
}
