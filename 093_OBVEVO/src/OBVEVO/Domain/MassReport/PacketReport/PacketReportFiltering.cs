using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassReport.PacketReport
{
    /// <summary>
    /// Класс для фильтрации в пакетном отчете
    /// </summary>
    public class PacketReportFiltering
    {
        /// <summary>
        /// Список кредиторов, по которым будет вестись фильтрация
        /// </summary>
        [JsonProperty("creditors")]
        public string[] Creditors { get; set; }

        /// <summary>
        /// Статус отчета
        /// </summary>
        [JsonProperty("status")]
        public ReportStatus Status { get; set; }

        /// <summary>
        /// Тип фильтрации по кредиторам
        /// </summary>
        [JsonProperty("creditorFiltrationType")]
        public CreditorFiltrationType CreditorFiltrationType { get; set; }

        /// <summary>
        /// Признак, нужно ли сортировать процедуры по алфавиту
        /// </summary>
        [JsonProperty("isSortProceduresAsc")]
        public Boolean IsSortProceduresAsc { get; set; }
    }
}
