/*
 * Wraps a Motorcycle array; Movable.Motorcycles holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class MotocyclesList
    {
        public Motorcycle[] MotocycleList { get; set; }
    }
}
