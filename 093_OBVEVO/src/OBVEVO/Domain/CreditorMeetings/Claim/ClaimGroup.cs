using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Claim
{
    public class ClaimGroup
    {
        /// <summary>
        /// Each new group gets a fresh Guid, which a deserialized id then replaces.
        /// </summary>
        private Guid id = Guid.NewGuid();

        [JsonProperty(PropertyName = "правоГолоса")]
        public bool CanVote { set; get; }
        [JsonProperty(PropertyName = "зарегистрирован")]
        public bool IsRegistred { set; get; }
        /// <summary>
        /// ФИО представителя
        /// </summary>
        [JsonProperty(PropertyName = "ФИОПредставителя", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string RepresentativeName { get; set; }
        /// <summary>
        /// Реквизиты документа, удостоверяющего полномочия представителя
        /// </summary>
        [JsonProperty(PropertyName = "реквизитыДокумента", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string Document { get; set; }
        /// <summary>
        /// Сумма требования
        /// </summary>
        [JsonProperty(PropertyName = "требованияСумма")]
        public ClaimSum ClaimSum { get; set; }
        /// <summary>
        /// Массив со статичными(предусмотренными id) идентфикаторами cкредиторов
        /// </summary>
        [JsonProperty(PropertyName = "idСокредиторов")]
        public Guid[] CoCreditorIds { get; set; }
        /// <summary>
        /// id текущей группы
        /// </summary>
        [JsonProperty(PropertyName = "id")]
        public Guid Id { get => id; set => id = value; }
        /// <summary>
        /// Является ли текущая группа представителем группы
        /// </summary>
        [JsonProperty(PropertyName = "isCoCreditors")]
        public bool IsCoCreditors { get; set; }
    }
}
