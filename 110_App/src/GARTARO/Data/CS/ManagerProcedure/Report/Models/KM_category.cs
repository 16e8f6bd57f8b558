namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Категория объектов КМ.
    /// </summary>
    public class Категория_объектов_КМ
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование_категории { get; set; }
        
        /// <summary>
        /// Сведения о стоимости.
        /// </summary>
        public СведенияОСтоимости Стоимость_в_группе_КМ { get; set; }

        /// <summary>
        /// Стоимость в залоге.
        /// </summary>
        public СведенияОСтоимости Стоимость_в_группе_КМ_в_залоге { get; set; }

        /// <summary>
        /// Номер в отчете.
        /// </summary>
        public int Номер_в_отчете { get; set; }

        /// <summary>
        /// Подкатегория.
        /// </summary>
        public System.Collections.Generic.List<Подкатегория_объектов_КМ> Подкатегории_объектов_КМ { get; set; }
    }
    /// <summary>
    /// Подкатегория объектов КМ.
    /// </summary>
    public class Подкатегория_объектов_КМ
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование_категории { get; set; }
        /// <summary>
        /// Сведения о стоимости.
        /// </summary>
        public СведенияОСтоимости Стоимость_в_группе_КМ { get; set; }
        /// <summary>
        /// Номер в отчете.
        /// </summary>
        public int Номер_в_отчете { get; set; }
    }
}
