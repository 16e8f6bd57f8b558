using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// A spouse of the debtor in the report (DebtorData.GetSpouse fills it, the validation reads it).
    /// </summary>
    public class Супруг : ФИО
    {
        public string ФИО_творительный_падеж { get; set; }

        public string ФИО_родительный_падеж { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime? Брак_заключен_дата { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime? Брак_расторгнут_дата { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime? Дата_смерти_супруга { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime? Брачный_договор_дата { get; set; }

        public string Брачный_договор_формулировка { get; set; }

        public bool Текущий_супруг { get; set; }
    }
}
