/*
 * Wraps a Garage array; RealEstate.Garages holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class GaragesList
    {
        public Garage[] GarageList { get; set; }
    }
}
