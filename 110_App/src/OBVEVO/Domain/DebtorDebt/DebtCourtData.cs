namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Court stage of recovering a debt; the flags and the text date, time and case fields are
    /// independent, so a set flag does not require a filled date.
    /// </summary>
    public class DebtCourtData
    {
        /// <summary>
        /// Направлен
        /// </summary>
        public bool IsSend { get; set; }
        /// <summary>
        /// Запланировано судебное заседание
        /// </summary>
        public bool IsCourtHearingScheduled { get; set; }
        /// <summary>
        /// Дата отправки
        /// </summary>
        public string SendDate { get; set; }
        /// <summary>
        /// Дата проведения судебного заседания
        /// </summary>
        public string CourtHearingDate { get; set; }
        /// <summary>
        /// Время проведения судебного заседания
        /// </summary>
        public string CourtHearingTime { get; set; }
        /// <summary>
        /// Наименование суда
        /// </summary>
        public string CourtTitle { get; set; }
        /// <summary>
        /// Номер дела
        /// </summary>
        public string CaseNumber { get; set; }
        /// <summary>
        /// Примечение
        /// </summary>
        public string Notes { get; set; }
    }
}
