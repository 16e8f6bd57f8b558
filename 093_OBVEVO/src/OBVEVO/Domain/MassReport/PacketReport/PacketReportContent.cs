using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport.PacketReport
{
    /// <summary>
    /// Содержимое пакетного отчета
    /// </summary>
    public class PacketReportContent
    {
        /// <summary>
        /// Список отчетов
        /// </summary>
        [JsonProperty("reports")]
        public List<PacketReport> Reports { get; set; }

        /// <summary>
        /// Список кредиторов для фильтрации
        /// </summary>
        [JsonProperty("creditors")]
        public List<ReportCreditor> Creditors { get; set; }
    }
}
