using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Суд
    /// </summary>
    public class Court
    {
        /// <summary>
        /// Наименование суда (в именительном падеже) (обязательно к заполнению)
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }
        /// <summary>
        /// Адрес суда без почтового индекса
        /// </summary>
        [JsonProperty("addressWithoutIndex")]
        public string AddressWithoutIndex { get; set; }
        /// <summary>
        /// Наименование суда (в родительном падеже)
        /// </summary>
        [JsonProperty("titleRodPadezh")]
        public string TitleRodPadezh { get; set; }
    }
}
