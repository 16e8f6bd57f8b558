using System.Collections.Generic;
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Объекта гражданина
    /// </summary>
    public class ИмуществоГражданина
    {
        /// <summary>
        /// Объекты не в залоге.
        /// </summary>
        public List<Категория_объектов_ИГ> Объекты_не_в_залоге { get; set; }
        /// <summary>
        /// Итоги по объектам.
        /// </summary>
        public СведенияОСтоимостиИГ Итоговая_стоимость_не_в_залоге {get; set; }

        /// <summary>
        /// Объекты в залоге.
        /// </summary>
        public List<Категория_объектов_ИГ> Объекты_в_залоге { get; set; }
        /// <summary>
        /// Итоги по залогу.
        /// </summary>
        public СведенияОСтоимостиИГ Итоговая_стоимость_в_залоге { get; set; }
    }

    /// <summary>
    /// Категория объекта ИГ.
    /// </summary>
    public class Категория_объектов_ИГ
    {
        /// <summary>
        /// Категория.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Список объектов.
        /// </summary>
        public List<Объект_ИГ> Список_объектов { get; set; }
    }

    /// <summary>
    /// Объект ИГ.
    /// </summary>
    public class Объект_ИГ
    {
        /// <summary>
        /// Наименование объекта.
        /// </summary>
        public string Наименование_объекта { get; set; }

        /// <summary>
        /// Категория ВПиТ, подгруппа
        /// </summary>
        public string Подгруппа { get; set; }

        /// <summary>
        /// Сведения о стоимости.
        /// </summary>
        public СведенияОСтоимостиИГ Сведения_о_стоимости { get; set; }

    }
}
