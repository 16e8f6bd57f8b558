/*
 * Wraps an Agricultural array; Movable.Agriculturals holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class AgriculturalsList
    {
        public Agricultural[] AgriculturalList { get; set; }
    }
}
