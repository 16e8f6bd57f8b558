using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// Representative record with Guid ids; an absent id deserializes to Guid.Empty rather than
    /// failing.
    /// </summary>
    public class CreditorRepresentative
    {
        /// <summary>
        /// Id представителя кредитора
        /// </summary>
        [JsonProperty("representativeId")]
        public Guid Id { get; set; }

        /// <summary>
        /// Id всех кредиторов для одного АУ в одной процедуре
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Id должника
        /// </summary>
        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        /// <summary>
        /// Контактное лицо кредитора
        /// </summary>
        [JsonProperty("creditorContactId")]
        public Guid CreditorContactId { get; set; }

        /// <summary>
        /// Имя представителя/доверителя
        /// </summary>
        [JsonProperty("fullName")]
        public string FullName { get; set; }

        /// <summary>
        /// Free text for the power of attorney document; no format is enforced here.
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
