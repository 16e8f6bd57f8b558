/*
 * Carries save options for a permission document bound to camelCase JSON keys: target path,
 * opening after save, attaching the manager's signature and adding to outgoing mail.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.SaveToPathDocument {
    public class SaveToPathPermissionFund
    {
        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; }

        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        [JsonProperty("isAttachManagerSign")]
        public bool IsAttachManagerSign { get; set; }

        [JsonProperty("isAddMailOut")]
        public bool IsAddMailOut { get; set; }
    }
}
