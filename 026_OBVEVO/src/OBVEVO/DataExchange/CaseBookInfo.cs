using System;
using System.Collections.Generic;

namespace OBVEVO.DataExchange
{
    /// <summary>
    /// Информация по документу картотеки дел.
    /// </summary>
    public class CaseBookInfo
    {
        /// <summary>
        /// Полный путь к файлу.
        /// </summary>
        public string FilePath { get; set; }

        /// <summary>
        /// Идентификатор документа.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Дата документа.
        /// </summary>
        public DateTime Date { get; set; }

        /// <summary>
        /// Дата публикации документа.
        /// </summary>
        public DateTime? PublishDate { get; set; }

        /// <summary>
        /// Тип документа.
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Текст документа.
        /// </summary>
        public List<string> ContentNames { get; set; }

        /// <summary>
        /// Дата проведения заседания.
        /// </summary>
        public DateTime? HearingDate { get; set; }

        /// <summary>
        /// Место проведения заседания.
        /// </summary>
        public string HearingPlace { get; set; }

        /// <summary>
        /// Суд рассматривающий дело.
        /// </summary>
        public string Court { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        public CaseBookInfo()
        {
            // The list starts empty rather than null, so callers can add content names or
            // enumerate them without a null check.
            ContentNames = new List<string>();
        }
    }
}
