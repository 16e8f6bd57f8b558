using System;
using Newtonsoft.Json;

namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Класс дла формирования JSON сообщения.
    /// </summary>
    public class MessageModel
    {
        /// <summary>
        /// Наименование сообщения.
        /// </summary>
        [JsonProperty("title")]
        public string Title => MessageTypeExtension.GetMessageName(MessageType);

        /// <summary>
        /// Наименование типа сообщения.
        /// </summary>
        [JsonProperty("type")]
        public string Type => MessageType.ToString();

        /// <summary>
        /// Тип сообщения.
        /// </summary>
        [JsonIgnore]
        private MessageType MessageType { get; }

        #region Конструкторы

        /// <summary>
        /// Создание экземпляра класса оболочки MessageType.
        /// </summary>
        /// <param name="messageType">Тип сообщения ЕФРСБ.</param>
        public MessageModel(MessageType messageType)
        {
            // Only the enum value is kept; title and type are computed from it on each
            // serialization, so they always agree.
            MessageType = messageType;
        }

        #endregion
    }
}
