using Newtonsoft.Json;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// Заседание суда
    /// </summary>
    public class Заседание_суда
    {
        /// <summary>
        /// Иск_направлен
        /// </summary>
        public bool Иск_направлен { get => _Иск_направлен; set => _Иск_направлен = value; } private bool _Иск_направлен { get; set; }

        /// <summary>
        /// Назначено
        /// </summary>
        public bool Назначено { get => _Назначено; set => _Назначено = value; } private bool _Назначено { get; set; }

        /// <summary>
        /// Дата_отправления_иска
        /// </summary>
        public DateTime? Дата_отправления_иска { get => _Дата_отправления_иска; set => _Дата_отправления_иска = value; } private DateTime? _Дата_отправления_иска { get; set; }

        /// <summary>
        /// Дата_заседания
        /// </summary>
        public DateTime? Дата_заседания { get => _Дата_заседания; set => _Дата_заседания = value; } private DateTime? _Дата_заседания { get; set; }

        /// <summary>
        /// Время_заседания
        /// </summary>
        public string Время_заседания { get => _Время_заседания; set => _Время_заседания = value; } private string _Время_заседания { get; set; }

        /// <summary>
        /// Наименование_суда
        /// </summary>
        public string Наименование_суда { get => _Наименование_суда; set => _Наименование_суда = value; } private string _Наименование_суда { get; set; }

        /// <summary>
        /// Номер_дела
        /// </summary>
        public string Номер_дела { get => _Номер_дела; set => _Номер_дела = value; } private string _Номер_дела { get; set; }

        /// <summary>
        /// Примечание
        /// </summary>
        public string Примечание { get => _Примечание; set => _Примечание = value; } private string _Примечание { get; set; }
    }
}
