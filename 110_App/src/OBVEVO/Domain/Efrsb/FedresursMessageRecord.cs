using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Класс для хранения ответов на сообщения ФедРесурса (для ручки ApproveMessagesToCreate)
    /// </summary>
    public class FedresursMessageRecord
    {
        /// <summary>
        /// ID сообщения
        /// </summary>
        public int MessageId;
        /// <summary>
        /// Дата публикации 
        /// </summary>
        public DateTime PublishDate;
        /// <summary>
        /// Номер сообщения ЕФРСБ (совместно с ревизией формируются ссылки на сообщения)
        /// </summary>
        public int Revision;
        /// <summary>
        /// Тело сообщения
        /// </summary>
        public string Body;
        /// <summary>
        /// Тип сообщения. 4.2 которые можно отправлять. Остальные требуют извещения. 
        /// По хорошему, надо оставить только разрешенные из 4.2. 
        /// А разрешения на создание сообщений об извещении должны находиться вне этого класса, 
        /// перед вызовом/созданием этого класса.
        /// </summary>
        public string MessageType;
        /// <summary>
        /// Номер сообщения. Возможно уже не используется более.
        /// </summary>
        public string MessageNumber;
        /// <summary>
        /// ID сообщения ЕФРСБ. Формирует ЕФРСБ. По нему обновляется статус у сообщения.
        /// </summary>
        public string MessageGuid;
        /// <summary>
        /// Тип депеши используется для возможности создания сообщений о проведении собрания
        /// </summary>
        public string DecisionType;
        /// <summary>
        /// ID Должника
        /// </summary>
        public Guid DebtorId;
        /// <summary>
        /// Тип арбитражного акта
        /// </summary>
        public short MessageArbitralDecreeType { get; set; } = -1;//4.0.13.29;
    }
}
