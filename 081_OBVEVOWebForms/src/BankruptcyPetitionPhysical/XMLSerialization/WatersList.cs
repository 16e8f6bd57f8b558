/*
 * Wraps a Water array; Movable.Waters holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class WatersList
    {
        public Water[] WaterList { get; set; }
    }
}
