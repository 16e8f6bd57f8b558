/*
 * Holds save-to-disk options bound to JSON keys; OpenAfterSave starts false explicitly, the other
 * two flags start false as bool defaults, and PathToSave stays null until set.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.SaveToPathDocument
{
    public class SaveToPathPermissionFund
    {
        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; } = false;

        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        [JsonProperty("isAttachManagerSign")]
        public bool IsAttachManagerSign { get; set; }

        [JsonProperty("isAddMailOut")]
        public bool IsAddMailOut { get; set; }
    }
}
