using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Информация о собрании
    /// </summary>
    public class MeetingInfo
    {
        /// <summary>
        /// Заочная форма
        /// </summary>
        public bool IsAbsentForm { get; set; }

        /// <summary>
        /// Адрес собрания
        /// </summary>
        public string MeetingSite { get; set; }

        /// <summary>
        /// Дата собрания
        /// </summary>
        public DateTime MeetingDate { get; set; }

        /// <summary>
        /// Номер на сайте ЕФРСБ
        /// </summary>
        public string MessageNumber { get; set; }

        /// <summary>
        /// Ссылка на собрание
        /// </summary>
        public string EfrsbUrl { get; set; }

        /// <summary>
        /// Тип собрания
        /// </summary>
        public MeetingType Type { get; set; }

        /// <summary>
        /// Дата публикации на сайте ЕФРСБ
        /// </summary>
        public DateTime EfrsbPublishDate { get; set; }
    }
}
