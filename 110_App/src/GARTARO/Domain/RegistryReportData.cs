using Newtonsoft.Json;

namespace GARTARO.Domain
{
    /// <summary>
    /// Values for the registry report template, all passed as preformatted strings rather than
    /// numbers.
    /// </summary>
    public class RegistryReportData
    {
        [JsonProperty("procedureType")]
        public string ProcedureType { get; set; }

        [JsonProperty("notificationCreditorsText")]
        public string NotificationCreditorsText { get; set; }
        /// <summary>
        /// Общее количество рассмотренных заявок
        /// </summary>
        [JsonProperty("totalReviewedClaim")]
        public string TotalReviewedClaim { get; set; }
        /// <summary>
        /// Кол-во заявленных и рассмотренных требований
        /// </summary>
        [JsonProperty("declaredAndReviewed")]
        public string DeclaredAndReviewed { get; set; }
        /// <summary>
        /// Кол-во требований по которым были приняты решения о включении требований кредиторов
        /// </summary>
        [JsonProperty("decisionsWereMadeToInclude")]
        public string DecisionsWereMadeToInclude { get; set; }
        /// <summary>
        /// Кол-во требований по которым были приняты решения об отказе
        /// </summary>
        [JsonProperty("decisionToRefuse")]
        public string DecisionToRefuse { get; set; }
        /// <summary>
        /// Кол-во кредиторов включенных в реестр
        /// </summary>
        [JsonProperty("countCreditorsInclude")]
        public string CountCreditorsInclude { get; set; }
        /// <summary>
        /// Общая сумма установленных требований
        /// </summary>
        [JsonProperty("totalSum")]
        public string TotalSum { get; set; }
    }
}
