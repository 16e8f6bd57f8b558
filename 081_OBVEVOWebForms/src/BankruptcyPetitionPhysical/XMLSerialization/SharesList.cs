/*
 * Wraps a SharesData array; Property.Shares holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class SharesList
    {
        public SharesData[] ListShares { get; set; }
    }
}
