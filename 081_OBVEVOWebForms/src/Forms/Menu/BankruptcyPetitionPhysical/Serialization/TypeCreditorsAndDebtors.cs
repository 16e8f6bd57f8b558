/*
 * An internal enum whose three values, Monetary, Payments and NonMonetary, take the implicit
 * values 0 to 2.
 */
namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    internal enum TypeCreditorsAndDebtors
    {
        Monetary,

        Payments,

        NonMonetary
    }
}
