/*
 * Extends ContactBase with a Contract string, used for pledge holders.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class MortgageHolderType : ContactBase
    {
        public string Contract { get; set; }
    }
}
