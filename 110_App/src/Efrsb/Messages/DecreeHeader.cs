using System;
using App.Efrsb.CreditorReport;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace Efrsb.Messages
{
    /// <summary>
    /// Данные о событии документа
    /// </summary>
    public class DecreeHeader
    {
        /// <summary>
        /// Тип сообщения
        /// </summary>
        [JsonProperty("messageType")]
        public MessageType MessageType { get; set; }

        /// <summary>
        /// Тип определения
        /// </summary>
        [JsonProperty("arbitralDecreeType")]
        public CourtActKind DecreeType { get; set; }

        /// <summary>
        /// Код должника
        /// </summary>
        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }
        
        /// <summary>
        /// Код процедуры ЕФРСБ
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManagementProcessId { get; set; }

        /// <summary>
        /// Код сообщения
        /// </summary>
        [JsonProperty("itemId")]
        public Guid? ItemId { get; set; }

        /// <summary>
        /// Наименование процедуры
        /// </summary>
        [JsonProperty("procedureName")]
        public string ProcedureName { get; set; }

        /// <summary>
        /// Наименование события
        /// </summary>
        [JsonProperty("eventName")]
        public string EventName { get; set; }

        /// <summary>
        /// Описание события
        /// </summary>
        [JsonProperty("eventToolTipText")]
        public string EventToolTipText { get; set; }

        /// <summary>
        /// Дата события (если с наименованием события есть дата)
        /// </summary>
        [JsonProperty("dateInEventName")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? DateInEventName { get; set; }

        /// <summary>
        /// Дата наступления (если с наименованием события есть флаг "Требуется дата наступления события")
        /// </summary>
        [JsonProperty("needOccurrenceDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? NeedOccurrenceDate { get; set; }

        /// <summary>
        /// Ожидаемая дата события
        /// </summary>
        [JsonProperty("estimatedDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? EstimatedDate { get; set; }

        /// <summary>
        /// Название типа сообщения
        /// </summary>
        [JsonProperty("messageTypeName")]
        public string MessageTypeName { get; set; }

        /// <summary>
        /// Номер сообщения
        /// </summary>
        [JsonProperty("messageNumber")]
        public string MessageNumber { get; set; }

        /// <summary>
        /// Дата сообщения
        /// </summary>
        [JsonProperty("messageDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? MessageDate { get; set; }

        /// <summary>
        /// Строковое представление GUID сообщения
        /// </summary>
        [JsonProperty("messageGuidText")]
        public string MessageGuidText { get; set; }
    }
}
