using Newtonsoft.Json;

namespace OBVEVO.Domain.PassportDocument
{
    /// <summary>
    /// Информация о подразделении для проверки паспортных данных
    /// </summary>
    public class SubdivisionInfo
    {
        /// <summary>
        /// Идентиикатор подразделения (код)
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// Наименование подразделения
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Код для выгрузки в НИС ЕИСНА
        /// </summary>
        [JsonProperty("code")]
        public string Code { get; set; }
    }
}
