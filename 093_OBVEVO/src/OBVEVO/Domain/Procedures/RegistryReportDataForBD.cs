using Newtonsoft.Json;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Figures for the registry report. They are kept as strings and written as given, with no
    /// numeric checking.
    /// </summary>
    public class RegistryReportDataForBD
    {
        /// <summary>
        /// Fields rather than properties, but Newtonsoft.Json still uses the names in the
        /// attributes.
        /// </summary>
        [JsonProperty("notificationCreditorsText")] public string NotificationCreditorsText;//адрес доставки оповещений 
        [JsonProperty("totalReviewedClaim")] public string TotalReviewedClaim;//Общий итог по рассмотренным требованиям          
        [JsonProperty("declaredAndReviewed")] public string DeclaredAndReviewed;//Заявлено и рассмотрено требований всего
        [JsonProperty("decisionsWereMadeToInclude")] public string DecisionsWereMadeToInclude;//Принято решений о включении требований
        [JsonProperty("decisionToRefuse")] public string DecisionToRefuse;//Принято решений об отказе во включении требований
    }
}
