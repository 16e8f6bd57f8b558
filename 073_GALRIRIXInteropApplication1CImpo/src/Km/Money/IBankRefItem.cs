/*
 * Read-only bank reference record with name, code, bik, legaladdress, phone and corr, implemented
 * by BankRefItem.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    public interface IBankRefItem
    {
        String name { get; }
        String code { get; }
        String bik { get; }
        String legaladdress { get; }
        String phone { get; }
        String corr { get; }
    }
}
