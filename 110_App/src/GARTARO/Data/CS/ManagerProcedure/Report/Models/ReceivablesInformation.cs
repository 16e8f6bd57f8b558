namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о дебеторке.
    /// </summary>
    public class СведенияОДебиторке
    {
        /// <summary>
        /// Дебиторка.
        /// </summary>
        public ДебиторскаяЗадолженность[] Дебиторка { get; set; }

        /// <summary>
        /// Сумма задолженности
        /// </summary>
        public string Сумма_задолженности { get; set; }

        /// <summary>
        /// Размер средств от взыскания.
        /// </summary>
        public string Размер_средств_от_взыскания { get; set; }
    }
}
