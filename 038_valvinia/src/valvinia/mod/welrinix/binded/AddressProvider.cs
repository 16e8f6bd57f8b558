/*
 * Formats a postal address from its parts by delegating to StringUtils.Address in the
 * RegionAndInicials form.
 */
using valvinia.mod.welrinix.bind_gartaro;
using OBVEVO.Common;

namespace valvinia.mod.welrinix.binded
{
    public class AddressProvider : IAddressProvider
    {
        public string BuildAddress(
            string postIndex,
            string region,
            string city,
            string aaddress)
        {
            return StringUtils.Address(postIndex, region, city, aaddress, StringUtils.AddressForm.RegionAndInicials);
        }
    }
}
