/*
 * Wraps a Truck array; Movable.Trucks holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class TrucksList
    {
        public Truck[] TruckList { get; set; }
    }
}
