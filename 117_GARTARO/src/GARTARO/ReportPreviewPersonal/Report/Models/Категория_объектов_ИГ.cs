using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Категория_объектов_ИГ
    /// </summary>
    public class Категория_объектов_ИГ
    {
        /// <summary>
        /// Наименование
        /// </summary>
        public string Наименование { get => _Наименование; set => _Наименование = value; } private string _Наименование { get; set; }

        /// <summary>
        /// Общая_стоимость_объектов_в_категории
        /// </summary>
        public СведенияОСтоимостиИГ Итоговая_стоимость_в_категории { get => _Итоговая_стоимость_в_категории; set => _Итоговая_стоимость_в_категории = value; } private СведенияОСтоимостиИГ _Итоговая_стоимость_в_категории { get; set; }

        /// <summary>
        /// Список_объектов
        /// </summary>
        public List<Объект_ИГ> Список_объектов { get => _Список_объектов; set => _Список_объектов = value; } private List<Объект_ИГ> _Список_объектов { get; set; }
    }
}
