using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassReport.PacketReport
{
    /// <summary>
    /// Отчет пакетный
    /// </summary>
    public class PacketReport : Report
    {
        /// <summary>
        /// Идентифкатор кредитора
        /// </summary>
        [JsonProperty("creditorId")]
        public Guid CreditorId { get; set; }


        /// <summary>
        /// Кредитор
        /// </summary>
        [JsonProperty("creditorName")]
        public String CreditorName { get; set; }
    }
}
