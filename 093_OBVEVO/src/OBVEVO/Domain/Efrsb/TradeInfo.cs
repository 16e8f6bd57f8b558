using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Сведений о торгах
    /// </summary>
    public class TradeInfo
    {
        /// <summary>
        /// Cсылки на веб-интерфейсы государственных информационных системах в сети «Интернет»
        /// </summary>
        public string EfrsbUrl { get; set; }

        /// <summary>
        /// Место проведения торгов
        /// </summary>
        public string TradeSite { get; set; }

        /// <summary>
        /// Дата проведения торгов
        /// </summary>
        public DateTime TradeDate { get; set; }

        /// <summary>
        /// Дата/время публикации ЕФРСБ
        /// </summary>
        public DateTime EfrsbPublishDate { get; set; }

        /// <summary>
        /// Тип торгов
        /// </summary>
        public string TradeType { get; set; }

        /// <summary>
        /// Номер сообщения ЕФРСБ
        /// </summary>
        public string MessageNumber { get; set; }
    }
}
