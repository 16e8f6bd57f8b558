/*
 * Wraps a House array; RealEstate.Houses holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class HousesList
    {
        public House[] HouseList { get; set; }
    }
}
