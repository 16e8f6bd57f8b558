/*
 * Holds address-editor switches serialized under camelCase JSON names; validation starts on and
 * both display options start off.
 */
namespace OBVEVO.Domain.Address
{
    using System;
    using Newtonsoft.Json;

    public class AddressOptions
    {
        public AddressOptions()
        {
            // Newtonsoft.Json runs this constructor before applying JSON values, so
            // ValidateAddress stays true when the JSON omits it.
            ValidateAddress = true;
        }

        [JsonProperty("showDetailedStreetAddress")]
        public Boolean ShowDetailedStreetAddress { get; set; }

        [JsonProperty("showCountrySection")]
        public Boolean ShowCountrySection { get; set; }

        [JsonProperty("validateAddress")]
        public Boolean ValidateAddress { get; set; }
    }
}
