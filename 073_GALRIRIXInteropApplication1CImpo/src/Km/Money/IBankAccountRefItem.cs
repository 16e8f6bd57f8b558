/*
 * Read-only bank account record: name, code, the Account string and the IBankRefItem of its bank.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Money 
{
    public interface IBankAccountRefItem
    {
        String name { get; }
        String code { get; }
        String Account { get; }
        IBankRefItem Bank { get; }
    }
}
