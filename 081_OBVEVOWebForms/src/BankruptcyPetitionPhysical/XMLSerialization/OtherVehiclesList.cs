/*
 * Wraps an OtherVehicle array; Movable.OtherVehicles holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class OtherVehiclesList
    {
        public OtherVehicle[] OtherVehicleList { get; set; }
    }
}
