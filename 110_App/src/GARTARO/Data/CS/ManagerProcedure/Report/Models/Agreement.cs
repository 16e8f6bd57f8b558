namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Договор
    /// </summary>
    public class ДоговорСпециалиста
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Номер.
        /// </summary>
        public string Номер { get; set; }
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }

        /// <summary>
        /// Сведения о договоре.
        /// </summary>
        public string Сведения_о_договоре { get; set; }

        /// <summary>
        /// Сроки по договору.
        /// </summary>
        public СрокиПоДоговру Срок { get; set; }

        /// <summary>
        /// Дополнительные соглашения.
        /// </summary>
        public ДопСоглашение[] Доп_соглашения { get; set; }

        /// <summary>
        /// Расторжение договора
        /// </summary>
        public string Расторжение_договора { get; set; }
    }

    /// <summary>
    /// Сроки по договору.
    /// </summary>
    public class СрокиПоДоговру
    {
        /// <summary>
        /// Начало.
        /// </summary>
        public string Начало { get; set; }

        /// <summary>
        /// Завершение.
        /// </summary>
        public ЗавершениеДоговора Конец { get; set; }
    }

    /// <summary>
    /// Завершение договора.
    /// </summary>
    public class ЗавершениеДоговора
    {
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Событие.
        /// </summary>
        public string Событие { get; set; }

    }

    /// <summary>
    /// Дополнительное соглашение.
    /// </summary>
    public class ДопСоглашение
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }
        /// <summary>
        /// Оплата.
        /// </summary>
        public string Оплата { get; set; }
    }
}
