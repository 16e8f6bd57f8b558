/*
 * Wraps a ValuableProperty array; Property.CashAndValuables holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class CashAndValuablesList
    {
        public ValuableProperty[] ListCashAndValuables { get; set; }
    }
}
