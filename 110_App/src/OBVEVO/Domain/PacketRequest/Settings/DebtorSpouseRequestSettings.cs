using Newtonsoft.Json;
using OBVEVO.Domain.PacketRequest.Settings;

namespace OBVEVO.Domain.PacketRequest.Settings
{
    /// <summary>
    /// Настройки ручного заполнения запроса должнику в ЗАГС
    /// </summary>
    public class DebtorSpouseRequestSettings : PacketRequestSettings
    {
        /// <summary>
        /// Прикладывать паспортные данные супругов
        /// </summary>
        [JsonProperty("isAttachSpousesPassportData")]
        public bool IsAttachSpousesPassportData { get; set; }

        /// <summary>
        /// Прикладывать свидетельство о регистрации/расторжении брака
        /// </summary>
        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public bool IsAttachMarrigeDivorceCertificate { get; set; } = true;

    }
}
