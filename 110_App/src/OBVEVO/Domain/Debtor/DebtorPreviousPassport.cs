namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Паспортные данные предыдущего паспорта
    /// </summary>
    public class DebtorPreviousPassport
    {
        /// <summary>
        /// Серия паспорта 
        /// </summary>
        public string PassportSerial { get; set; }
        /// <summary>
        /// Номер паспорта
        /// </summary>
        public string PassportNumber { get; set; }
        /// <summary>
        /// Кем выдан паспорт
        /// </summary>
        public string IssuedBy { get; set; }
        /// <summary>
        /// Дата рождения
        /// </summary>
        public string BirthDate { get; set; }
        /// <summary>
        /// Место рождения
        /// </summary>
        public string BirthPlace { get; set; }
        /// <summary>
        /// Код подразделения
        /// </summary>
        public string PassportCode { get; set; }
        /// <summary>
        /// Дата выдачи паспорта
        /// </summary>
        public string PassportDate { get; set; }
    }
}
