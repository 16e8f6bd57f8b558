using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Арбитражный управляющий
    /// </summary>
    public class Manager
    {
        /// <summary>
        /// ФИО (в формате "Фамилия Имя Отчество") (обязательно к заполнению)
        /// </summary>
        [JsonProperty("fullName")]
        public string FullName { get; set; }
        /// <summary>
        /// СНИЛС
        /// </summary>
        [JsonProperty("snils")]
        public string Snils { get; set; }
        /// <summary>
        /// ИНН (обязательно к заполнению)
        /// </summary>
        [JsonProperty("inn")]
        public string Inn { get; set; }
        /// <summary>
        /// Заполняется кодом из словаря "Роли АУ и СРО в ПК "Банкротство" (обязательно к заполнению)
        /// </summary>
        [JsonProperty("role")]
        public string Role { get; set; }
        /// <summary>
        /// Роль (дополнительный код)
        /// </summary>
        [JsonProperty("roledp")]
        public string RoleDP { get; set; }
        /// <summary>
        /// Почтовый адрес
        /// </summary>
        [JsonProperty("postAddress")]
        public string PostAddress { get; set; }
        /// <summary>
        /// Дополнительные сведения согласно настройкам
        /// </summary>
        [JsonProperty("additionalInfoBySettings")]
        public string AdditionalInfoBySettings { get; set; }
    }
}
