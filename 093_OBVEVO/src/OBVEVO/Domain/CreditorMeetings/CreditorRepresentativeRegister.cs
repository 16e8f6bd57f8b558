using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// Same JSON keys as CreditorRepresentative, but ids are strings, so values that are not valid
    /// Guids still deserialize here.
    /// </summary>
    public class CreditorRepresentativeRegister
    {
        /// <summary>
        /// Id доверенности/наблюдателя
        /// </summary>
        [JsonProperty("representativeId")]
        public string Id { get; set; }

        /// <summary>
        /// Id контакта кредитора
        /// </summary>
        [JsonProperty("creditorContactId")]
        public string CreditorContactId { get; set; }

        /// <summary>
        /// Имя доверителя/наблюдателя
        /// </summary>
        [JsonProperty("fullName")]
        public string FullName { get; set; }

        /// <summary>
        /// Документ доверенности
        /// </summary>
        [JsonProperty("document")]
        public string Document { get; set; }

        /// <summary>
        /// Статус доверенности/наблюдателя
        /// </summary>
        [JsonProperty("status")]
        public int Status { get; set; }
    }
}
