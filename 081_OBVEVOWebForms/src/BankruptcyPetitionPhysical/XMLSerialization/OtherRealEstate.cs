/*
 * An immovable item with no fields beyond those of ImmovableBase.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class OtherRealEstate : ImmovableBase
    {
    }
}
