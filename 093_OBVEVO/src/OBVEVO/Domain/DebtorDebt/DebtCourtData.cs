using System;

namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Суд - регистрация заявлений
    /// </summary>
    public class DebtCourtData
    {
        /// <summary>
        /// фактически направлено заявление
        /// </summary>
        public Boolean IsSend
        {
            // Auto-properties without initializers, so every string here starts as null and every
            // flag as false.
            get;
            set;
        }

        /// <summary>
        /// Суд назначил заседание
        /// </summary>
        public Boolean IsCourtHearingScheduled
        {
            get;
            set;
        }

        /// <summary>
        /// Отправлено в суд
        /// </summary>
        public String SendDate
        {
            // Dates and times are plain strings, so ordering or comparing them needs parsing by
            // the caller.
            get;
            set;
        }

        /// <summary>
        /// дата заседания
        /// </summary>
        public String CourtHearingDate
        {
            get;
            set;
        }

        /// <summary>
        /// Время заседания
        /// </summary>
        public String CourtHearingTime
        {
            // Hearing time is separate from the hearing date; either may be set without the other.
            get;
            set;
        }

        /// <summary>
        /// Название суда
        /// </summary>
        public String CourtTitle
        {
            get;
            set;
        }

        /// <summary>
        /// Регистрационный номер
        /// </summary>
        public String CaseNumber
        {
            get;
            set;
        }

        /// <summary>
        /// Комментарии
        /// </summary>
        public String Notes
        {
            get;
            set;
        }
    }
}
