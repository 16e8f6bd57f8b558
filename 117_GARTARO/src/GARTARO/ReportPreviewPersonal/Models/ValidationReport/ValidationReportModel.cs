/*
 * Data model passed between the form and its web page as JSON, listing blocks of missing report
 * data with their section identifiers and holding the user's chosen action. The JsonProperty names
 * set the camelCase keys the page reads and writes.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Models.ValidationReport
{
    public class ReportValidationInfo
    {
        /// <summary>
        /// Display text in information block
        /// </summary>
        public string DisplayText { get; set; }

        /// <summary>
        /// Identifiers the section of report
        /// </summary>
        public List<string> ValidationErrorIds { get; set; }

        /// <summary>
        /// Additional data in the section
        /// </summary>
        public List<string> AffectedSectionsReport { get; set; }
    }
    /// <summary>
    /// The form serializes this model in GetData, and BtnClick replaces it with the page's reply.
    /// </summary>
    public class ValidationReportModel
    {
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        [JsonProperty("debtorShortName")]
        public string DebtorShortName { get; set; }

        [JsonProperty("procedureShortName")]
        public string ProcedureShortName { get; set; }

        [JsonProperty("unverifiedData")]
        public List<ReportValidationInfo> UnverifiedData { get; set; }

        [JsonProperty("rememberСhoice")]
        public bool RememberСhoice { get; set; }

        /// <summary>
        /// If this is still None when the form closes, the closing handler picks a default action.
        /// </summary>
        [JsonProperty("validationReportAction")]
        public ValidationReportAction ValidationReportAction { get; set; }
    }
}
