/*
 * Read-only receivable contract, adding Adress, INN and DebtDate to the common item members.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
    public interface IKmItemDebtorDebt : IKmItem, ICloneable
    {
        String Adress { get; }
        String INN { get; }
        DateTime DebtDate { get; }
    }
}
