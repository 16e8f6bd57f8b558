/*
 * Wraps an OtherRealEstate array; RealEstate.OtherRealEstates holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class OtherRealEstatesList
    {
        public OtherRealEstate[] OtherRealEstateList { get; set; }
    }
}
