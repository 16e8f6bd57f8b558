/*
 * Wraps a Securities array; Property.OtherSecurities holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class OtherSecuritiesList
    {
        public Securities[] ListOtherSecurities { get; set; }
    }
}
