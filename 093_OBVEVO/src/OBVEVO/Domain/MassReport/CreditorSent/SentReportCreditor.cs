using Newtonsoft.Json;
using OBVEVO.Domain.MassReport.PacketReport;
using System;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Recipient of an e-mail notice: a report creditor plus the address and whether that address
    /// passed validation.
    /// </summary>
    public class SentReportCreditor : ReportCreditor
    {
        #region Properties

        /// <summary>
        /// Email
        /// </summary>
        [JsonProperty("email")]
        public String Email { get; set; }


        /// <summary>
        /// Есть ли валидные данные по email
        /// </summary>
        [JsonProperty("isValidEmail")]
        public Boolean IsValidEmail { get; set; }
        #endregion
    }
}
