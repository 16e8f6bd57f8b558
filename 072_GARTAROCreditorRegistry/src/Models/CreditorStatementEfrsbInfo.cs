using Newtonsoft.Json;
using System;

namespace GARTARO.CreditorRegistry.Models
{
    /// <summary>
    /// Данные связанного сообщения ЕФРСБ.
    /// </summary>
    public class CreditorStatementEfrsbInfo
    {
        /// <summary>
        /// Номер сообщения ЕФРСБ.
        /// </summary>
        [JsonProperty("messageNumber")]
        public string MessageNumber { get; set; }

        /// <summary>
        /// Дата публикации сообщения в ЕФРСБ.
        /// </summary>
        [JsonProperty("publicationDate")]
        public DateTime? PublicationDate { get; set; }
    }
}
