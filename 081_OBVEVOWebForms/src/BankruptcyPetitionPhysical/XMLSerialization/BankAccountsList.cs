/*
 * Wraps a BankAccount array; Property.BankAccounts holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class BankAccountsList
    {
        public BankAccount[] BankAccountList { get; set; }
    }
}
