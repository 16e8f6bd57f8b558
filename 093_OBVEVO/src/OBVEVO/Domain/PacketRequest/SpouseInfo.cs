using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о супруге/бывшем супруге для запроса.
    /// </summary>
    public class SpouseInfo : PersonInfo
    {
        /// <summary>
        /// Адрес регистрации супруга(и) по месту жительства
        /// </summary>
        [JsonProperty("address")]
        public AddressModel Address { get; set; } = new AddressModel();

        /// <summary>
        /// Признак, что это текущий супруг(а)
        /// </summary>
        [JsonProperty("isCurrent")]
        public bool IsCurrent { get; set; }
        
        /// <summary>
        /// Информация о свидетельстве о заключении брака
        /// </summary>
        [JsonProperty("marriageCertificate")]
        public MarriageCertificateModel MarriageCertificate { get; set; } = new MarriageCertificateModel();

        /// <summary>
        /// Информация о свидетельстве о расторжении брака / свидетельстве о смерти супруга.
        /// </summary>
        [JsonProperty("divorceCertificate")]
        public MarriageCertificateModel DivorceCertificate { get; set; } = new MarriageCertificateModel();
        
        /// <summary>
        /// Информация о брачном контракте
        /// </summary>
        [JsonProperty("contract")]
        public ContractModel Contract { get; set; } = new ContractModel();

        /// <summary>
        /// Defaults to an empty string rather than null, so a spouse without a previous name
        /// serialises as "" and templates can concatenate it without a null check.
        /// </summary>
        [JsonProperty("prevFioFormulation")]
        public string PrevFioFormulation { get; set; } = string.Empty;
        /// <summary>
        /// Short form of the previous name, with the same empty-string default as the full form
        /// above.
        /// </summary>
        [JsonProperty("shortPrevFioFormulation")]
        public string ShortPrevFioFormulation { get; set; } = string.Empty;

        /// <summary>
        /// Created empty by default like the certificates, so a living spouse still serialises a
        /// "deathInfo" object with empty fields rather than null.
        /// </summary>
        [JsonProperty("deathInfo")]
        public SpouseDeathDataEntryModel DeathInfo { get; set; } = new SpouseDeathDataEntryModel();
    }

    /// <summary>
    /// Dates use DateConverter, as in MarriageCertificateModel and ManagerProcedureInfo.StartDate,
    /// whereas the other dates in these models travel as plain strings and are not reformatted.
    /// </summary>
    public class ContractModel
    {
        /// <summary>
        /// Наименование брачного контракта
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }
        /// <summary>
        /// Дата брачного контракта
        /// </summary>
        [JsonProperty("contractDate")]
        [JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
        public DateTime? ContractDate { get; set; }
        /// <summary>
        /// Номер брачного контракта
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }
    }

    /// <summary>
    /// Reused for both the marriage and the divorce or death certificate of a spouse, so a field
    /// added here appears under both "marriageCertificate" and "divorceCertificate".
    /// </summary>
    public class MarriageCertificateModel
    {
        /// <summary>
        /// Дата свидетельства
        /// </summary>
        [JsonProperty("date")]
        [JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
        public DateTime? Date { get; set; }
        /// <summary>
        /// Серия свидетельства
        /// </summary>
        [JsonProperty("serial")]
        public string Serial { get; set; }
        /// <summary>
        /// Номер свидетельства
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }
        /// <summary>
        /// кем выдано
        /// </summary>
        [JsonProperty("givenBy")]
        public string GivenBy { get; set; }
        /// <summary>
        /// Имя документа с данными свидетельства в Х1
        /// </summary>
        [JsonProperty("docFileName")]
        public string DocFileName { get; set; }
    }

}
