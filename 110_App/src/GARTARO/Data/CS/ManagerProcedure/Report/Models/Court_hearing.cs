namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Заседание суда
    /// </summary>
    public class Заседание_суда
    {
        /// <summary>
        /// Иск направлен.
        /// </summary>
        public bool Иск_направлен { get; set; }

        /// <summary>
        /// Назначено.
        /// </summary>
        public bool Назначено { get; set; }

        /// <summary>
        /// Дата отправления иска.
        /// </summary>
        public System.DateTime? Дата_отправления_иска { get; set; }

        /// <summary>
        /// Дата заседания.
        /// </summary>
        public System.DateTime? Дата_заседания { get; set; }

        /// <summary>
        /// Время заседания.
        /// </summary>
        public string Время_заседания { get; set; }

        /// <summary>
        /// Наименование суда.
        /// </summary>
        public string Наименование_суда { get; set; }

        /// <summary>
        /// Номер дела.
        /// </summary>
        public string Номер_дела { get; set; }

        /// <summary>
        /// Примечание.
        /// </summary>
        public string Примечание { get; set; }
    }
}
