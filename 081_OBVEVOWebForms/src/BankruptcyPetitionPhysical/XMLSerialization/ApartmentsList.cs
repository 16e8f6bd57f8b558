/*
 * Wraps an Apartment array; RealEstate.Apartments holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class ApartmentsList
    {
        public Apartment[] ApartmentList { get; set; }
    }
}
