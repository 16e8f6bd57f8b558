/*
 * Holds one address element as a public text and id pair, both starting as empty strings.
 */
namespace OBVEVO.Domain.Address
{
    public class AddressField
    {
        public AddressField()
        {
        }
        public string text = "";
        public string id = "";
    }
}
