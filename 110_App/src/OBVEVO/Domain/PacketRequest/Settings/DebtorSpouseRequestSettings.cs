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
        public override bool IsAttachSpousesPassportData { get; set; }

        /// <summary>
        /// Прикладывать свидетельство о регистрации/расторжении брака
        /// </summary>
        [JsonProperty("isAttachMarrigeDivorceCertificate")]
        public override bool IsAttachMarrigeDivorceCertificate { get; set; } = true;

    }
}
