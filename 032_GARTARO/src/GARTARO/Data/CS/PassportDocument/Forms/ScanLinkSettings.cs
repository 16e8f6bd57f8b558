/*
 * JSON shape of the scan link exchanged with the page, under the names showLink and linkText.
 */
using Newtonsoft.Json;

namespace GARTARO.Data.CS.PassportDocument.Forms
{
    internal class ScanLinkSettings
    {
        [JsonProperty("showLink")]
        public bool ShowLink { get; set; }

        [JsonProperty("linkText")]
        public string LinkText { get; set; }
    }
}
