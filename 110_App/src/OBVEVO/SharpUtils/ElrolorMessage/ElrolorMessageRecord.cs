using System;

namespace OBVEVO.SharpUtils.ElrolorMessage
{
    public class ElrolorMessageRecord
    {
        /// <summary>
        /// Status and Code are plain ints with no meaning fixed here.
        /// </summary>
        public int Status;
        /// <summary>
        /// GUID записи.
        /// </summary>
        public Guid MessageGuid;
        public int Code;
        /// <summary>
        /// Тип сообщения (строка).
        /// </summary>
        public string MessageType;
        /// <summary>
        /// Дата / время записи.
        /// </summary>
        public DateTime CreatedAt;
        /// <summary>
        /// Body, sender, recipient and subject are public fields, not properties, so serializers
        /// that read only properties will skip them.
        /// </summary>
        public string Body;
        public string Sender;
        public string Recipient;
        public string Subject;
    }
}
