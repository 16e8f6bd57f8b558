using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Объект "Сообщение"
    /// </summary>
    public class Message
    {
        /// <summary>
        /// Текст сообщения
        /// </summary>
        [JsonProperty("editedText")]
        public string EditedText { get; set; }
        /// <summary>
        /// Номер сообщения на ЕФРСБ
        /// </summary>
        [JsonProperty("messageNumber")]
        public string MessageNumber { get; set; }
        /// <summary>
        /// Признак, указывающий что работа с сообщением закончена
        /// </summary>
        [JsonProperty("isPublished")]
        public bool IsPublished { get; set; }
        /// <summary>
        /// Установится в момент завершения работы над сообщением (обязательно к заполнению, если isPublished == true)
        /// </summary>
        [JsonProperty("publishDate")]
        public string PublishDate { get; set; }
        /// <summary>
        /// Тип сообщения
        /// </summary>
        [JsonProperty("messageType")]
        public string MessageType { get; set; }
    }
}
