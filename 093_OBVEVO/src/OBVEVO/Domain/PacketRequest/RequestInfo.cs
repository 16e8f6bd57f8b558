using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о запросе на формирование пакета исходящей документации
    /// </summary>
    public class RequestInfo
    {
        /// <summary>
        /// Тип запроса
        /// </summary>
        [JsonProperty("type")]
        public string Type { get; set; }

        /// <summary>
        /// Краткое название запроса
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Наименование документа
        /// </summary>
        [JsonProperty("documentName")]
        public string DocumentName { get; set; }

        /// <summary>
        /// Шаблон документа
        /// </summary>
        [JsonProperty("document")]
        public string Document { get; set; }
        /// <summary>
        /// Сущность документа
        /// </summary>
        [JsonProperty("predicate")]
        public string Predicate { get; set; }

        /// <summary>
        /// Номер отправки
        /// </summary>
        [JsonProperty("mailOutNumber")]
        public string MailOutNumber { get; set; }

        /// <summary>
        /// Информация по лицам, на которых в запросе запрашивается информация
        /// </summary>
        [JsonProperty("personList")]
        public PersonInfo[] PersonList { get; set; }

        /// <summary>
        /// Организация, на которую происходит выборка
        /// </summary>
        [JsonProperty("orgInfo")]
        public OrganizationInfo OrgInfo { get; set; } = new OrganizationInfo();

        /// <summary>
        /// Информация о получателях пакетов исходящей документации
        /// </summary>
        [JsonProperty("receivers")]
        public ReceiverInfo[] Receivers { get; set; }
    }
}
