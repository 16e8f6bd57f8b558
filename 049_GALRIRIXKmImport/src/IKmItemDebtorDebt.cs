/*
 * Debtor-specific fields over IKmItem, implemented by KmItemDebtorDebt.
 */
using System;

namespace GALRIRIX.KmImport
{
    public interface IKmItemDebtorDebt : IKmItem
    {
        string Adress{ get;}
        string INN { get;}
        DateTime DebtDate{get;}
    }
}
