using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Запись из ответа на запрос данных от Федресурса
    /// </summary>
    public class FedresursMessageRecord
    {
        /// <summary>
        /// ID сообщения на Федресурсе
        /// </summary>
        public int MessageId;

        /// <summary>
        /// ID должника на Федресурсе
        /// </summary>
        public Guid DebtorId;

        /// <summary>
        /// Версия сообщения
        /// </summary>
        public int Revision;

        /// <summary>
        /// Сообщение (в HTML)
        /// </summary>
        public string Body;

        /// <summary>
        /// Дата публикации
        /// </summary>
        public DateTime PublishDate;

        /// <summary>
        /// Тип сообщения
        /// </summary>
        public string MessageType;

        /// <summary>
        /// Тип сообщения - судебный акт ИЛИ собрание кредиторов
        /// </summary>
        public short MessageArbitralDecreeType { get; set; } = -1;

        /// <summary>
        /// Номер сообщения
        /// </summary>
        public string MessageNumber;

        /// <summary>
        /// Уникальный ID сообщения
        /// </summary>
        public string MessageGuid;

        /// <summary>
        /// Тип акта
        /// </summary>
        public string DecisionType;
    }
}
