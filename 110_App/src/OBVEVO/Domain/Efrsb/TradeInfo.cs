using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Информация о торгах
    /// </summary>
    public class TradeInfo
    {
        /// <summary>
        /// Ссылка на торги
        /// </summary>
        public string EfrsbUrl { get; set; }

        /// <summary>
        /// Тэг 'Указана электронная площадка, на которой будут проводиться торги'
        /// </summary>
        public string TradeSite { get; set; }

        /// <summary>
        /// Тэг 'Дата проведения торгов'
        /// </summary>
        public DateTime TradeDate { get; set; }

        /// <summary>
        /// Тэг 'Страница сообщения в ЕФРСБ' 'dateTime' 'Дата предыдущей редакции сообщения в ЕФРСБ'
        /// </summary>
        public DateTime EfrsbPublishDate { get; set; }

        /// <summary>
        /// Тип торгов
        /// </summary>
        public string TradeType { get; set; }

        /// <summary>
        /// Тэг 'Страница сообщения в ЕФРСБ' 'number' 'Номер предыдущей редакции сообщения в ЕФРСБ'
        /// </summary>
        public string MessageNumber { get; set; }
    }
}
