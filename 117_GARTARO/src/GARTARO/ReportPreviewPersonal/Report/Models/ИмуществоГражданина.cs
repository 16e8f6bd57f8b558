using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Имущество_гражданина
    /// </summary>
    public class ИмуществоГражданина
    {
        /// <summary>
        /// Список_объектов
        /// </summary>
        public List<Категория_объектов_ИГ> Список_объектов { get => _Список_объектов; set => _Список_объектов = value; } private List<Категория_объектов_ИГ> _Список_объектов { get; set; }

        /// <summary>
        /// Итоговая_стоимость
        /// </summary>
        public СведенияОСтоимостиИГ Итоговая_стоимость { get => _Итоговая_стоимость; set => _Итоговая_стоимость = value; } private СведенияОСтоимостиИГ _Итоговая_стоимость { get; set; }
    }
}
