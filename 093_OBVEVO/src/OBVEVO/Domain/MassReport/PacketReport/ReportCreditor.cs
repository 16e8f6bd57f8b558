using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassReport.PacketReport
{
    /// <summary>
    /// Кредитор, участвующий в формировании отчета по документам
    /// </summary>
    public class ReportCreditor
    {
        /// <summary>
        /// Идентификатор кредитора
        /// </summary>
        [JsonProperty("creditorId")]
        public Guid CreditorId { get; set; }


        /// <summary>
        /// Имя кредитора
        /// </summary>
        [JsonProperty("creditorName")]
        public String CreditorName { get; set; }
    }
}
