/*
 * Contract that builds one address string from postal index, region, city and street parts.
 */
namespace valvinia.mod.welrinix.bind_gartaro
{
    public interface IAddressProvider
    {
        string BuildAddress(string postIndex, string region, string city, string aaddress);
    }
}
