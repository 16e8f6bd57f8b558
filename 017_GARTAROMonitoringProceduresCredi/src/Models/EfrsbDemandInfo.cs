/*
 * One message record of a row. TabItemInfo holds two of them, ReceivingCreditorDemand and
 * CreditorsDemandRegistered, each with an optional date and Guid.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class EfrsbDemandInfo
    {
        public Guid Id { get; set; }
        public string MessageNumber { get; set; }
        [JsonConverter(typeof(DateConverter))]
        public DateTime? MessageDate { get; set; }
        public Guid? MessageGuidText { get; set; }
    }
}
