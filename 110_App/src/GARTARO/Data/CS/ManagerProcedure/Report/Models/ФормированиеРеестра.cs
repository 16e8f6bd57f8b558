namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о формировании реестра требований кредитора
    /// </summary>
    public class ФормированиеРеестра
    {
        /// <summary>
        /// Сведения о публикации о введении процедуры
        /// </summary>
        public Публикация Публикация_о_введении { get; set; }
        /// <summary>
        /// Free text, not a structured record like the publication above it.
        /// </summary>
        public string Уведомление_кредиторов { get; set; }
        /// <summary>
        /// Информация о дате закрытия реестра (дата окончания срока для предъявления требований)
        /// </summary>        
        public string Дата_закрытия_реестра { get; set; }
        /// <summary>
        /// Сведения о количестве рассмотренных требований
        /// </summary>
        public long Всего_рассмотрено_заявленных_требований { get; set; }
        /// <summary>
        /// Информация о заявлении и рассмотрении возражений относительно требований
        /// кредиторов
        /// </summary>
        public long Заявлено_и_рассмотрено_возражений { get; set; }
        /// <summary>
        /// Counts are long and default to 0, so an unfilled count cannot be told apart from a real
        /// zero.
        /// </summary>
        public long Принято_решений_о_включении { get; set; }
        public long Принято_решений_об_отказе { get; set; }
        public long Количество_кредиторов_включенных_в_реестр { get; set; }
        /// <summary>
        /// Stored as an unformatted decimal; its unit is given by the Суммы_указаны_в field of the
        /// update payload.
        /// </summary>
        public decimal Общая_сумма_требований { get; set; }
    }
}
