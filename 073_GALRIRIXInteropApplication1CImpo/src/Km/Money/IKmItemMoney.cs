/*
 * Holds money-specific members only; it does not extend IKmItem, so KmItemMoney takes the common
 * members from KmItem.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    public interface IKmItemMoney
    {
        MoneyAccountType MoneyType { get; }
        string Valuta { get; }
        IBankAccountRefItem BankAccount { get; }
        string TypeAccount { get; }
    }
}
