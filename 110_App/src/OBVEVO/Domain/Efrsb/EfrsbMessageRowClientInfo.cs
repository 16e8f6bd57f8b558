using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Flat copy of a registry message row for the client. It uses public fields rather than
    /// properties, and PublishDate is a string, so any sorting by it is textual unless it is parsed
    /// first.
    /// </summary>
    public class EfrsbMessageRowClientInfo
    {
        /// <summary>
        /// Id сообщения из изначального сообщения.
        /// </summary>
        public string Id;
        /// <summary>
        /// Revision из изначального сообщения.
        /// </summary>
        public int Revision;
        /// <summary>
        /// Body из изначального сообщения.
        /// </summary>
        public string Body;
        /// <summary>
        /// УВ из изначального сообщения
        /// </summary>
        public string ArbitrManagerID;
        /// <summary>
        /// Дата публикации (нужна для сортировки)
        /// </summary>
        public string PublishDate;
        /// <summary>
        /// Тип сообщения
        /// </summary>
        public string MessageInfo_MessageType;
        /// <summary>
        /// Тип депеши
        /// </summary>
        public string DecisionType;
        /// <summary>
        /// GUID дела.
        /// </summary>
        public string BankruptID;
        /// <summary>
        /// Номер сообщения
        /// </summary>
        public string Number;
        /// <summary>
        /// Guid сообщения.
        /// </summary>
        public string MessageGUID;
    };
}
