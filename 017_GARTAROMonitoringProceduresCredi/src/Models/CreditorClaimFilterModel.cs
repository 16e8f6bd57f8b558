/*
 * Holds the claim-tab filter that the page sends as JSON. It adds a date filter, text filters and
 * choice filters to the base filter fields.
 */
using System;
using GARTARO.MonitoringProcedures.Seed.Models;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.CreditorClaim;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class CreditorClaimFilterModel : BaseFilterModel
    {
        /// <summary>
        /// DateConverter controls how this nullable date is read from and written to JSON.
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ClaimDateFilter { get; set; }
        public string ProcedureFilter { get; set; }
        public string CreditorFilter { get; set; }
        public ReceivingCreditorDemandFilterType ReceivingCreditorDemandFilter { get; set; }
        public ClaimReviewSent ClaimReviewSentFilter { get; set; }
        public CreditorsDemandRegisteredFilterType CreditorsDemandRegisteredFilter { get; set; }
    }
}
