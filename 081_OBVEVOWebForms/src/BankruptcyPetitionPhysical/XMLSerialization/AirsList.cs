/*
 * Wraps an Air array; Movable.Airs holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class AirsList
    {
        public Air[] AirList { get; set; }
    }
}
