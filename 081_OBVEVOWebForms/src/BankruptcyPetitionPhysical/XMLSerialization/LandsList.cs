/*
 * Wraps a Land array; RealEstate.Lands holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class LandsList
    {
        public Land[] LandList { get; set; }
    }
}
