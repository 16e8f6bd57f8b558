using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    /// <summary>
    /// Creditor as a meeting participant: claim sum, representative and computed vote shares.
    /// </summary>
    public class CreditorMember : VoteMember
    {
        /// <summary>
        /// NonObjectToObjectConverter lets a non-object JSON value be read into a ClaimSum object.
        /// </summary>
        [JsonConverter(typeof(NonObjectToObjectConverter<ClaimSum>))]
        [JsonProperty("требованияСумма")]
        public ClaimSum ClaimSum { get; set; }

        /// <summary>
        /// true - кредитор, участвующий в совместных требованиях
        /// </summary>
        [JsonProperty("isCoCreditors")]
        public bool IsCoCreditors { get; set; }

        /// <summary>
        /// Идентификаторы совместных требований(если кредитор участвует в совместны требованиях, то список идентификаторов, если кредитор независим, то отсутствует поле)
        /// </summary>
        [JsonProperty("idСовместныхТребований", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public Guid[] JointClaimId { get; set; }

        /// <summary>
        /// ФИО представителя
        /// </summary>
        [JsonProperty("ФИОПредставителя", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string RepresentativeName { get; set; }

        /// <summary>
        /// Реквизиты доверенности
        /// </summary>
        [JsonProperty("реквизитыДокумента", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string Document { get; set; }

        /// <summary>
        /// Идентификатор представителя кредитора
        /// </summary>
        [JsonProperty("representativeId", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string RepresentativeId { get; set; }

        /// <summary>
        /// отформатированые значения для вывода на форму
        /// </summary>
        [JsonProperty("требованияСуммаФорматированная", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ClaimSumFormat { get; set; }

        /// <summary>
        /// Preformatted pledge sum for display; it is not recomputed from ClaimSum here.
        /// </summary>
        [JsonProperty("требованияСуммаЗалоговаяФорматированная", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ClaimSumMortgageFormat { get; set; }

        /// <summary>
        /// Free-form text with no values enforced here.
        /// </summary>
        [JsonProperty("arrayType", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string ArrayType { get; set; }

        /// <summary>
        /// Получит ли кредитор уведомление
        /// </summary>
        [JsonProperty("уведомления", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public bool? IsNotification { get; set; }

        /// <summary>
        /// Расчетные поля ...от присутствующих
        /// </summary>
        [JsonProperty("процентОтПрисутсвующих", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string PresentPersent { get; set; }

        /// <summary>
        /// Расчетные поля ...от реестра
        /// </summary>
        [JsonProperty("процентОтРеестра", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string RegistryPersent { get; set; }

        /// <summary>
        /// Время регистрации
        /// </summary>
        [JsonProperty("времяРегистрации", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string RegistrationTime { get; set; }
    }
}
