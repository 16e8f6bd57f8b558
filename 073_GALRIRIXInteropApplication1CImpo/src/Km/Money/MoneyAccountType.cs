/*
 * Kinds of money account; CASH is zero, so any MoneyAccountType field that is never assigned holds
 * CASH.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    public enum MoneyAccountType
    {
        CASH = 0,
        BANK = 1,
        OTHER = 2
    }
}
