using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Registry report figures kept as strings and mapped to JSON camelCase names; these are public
    /// fields, not properties.
    /// </summary>
    public class RegistryReportDataForBD
    {
        /// <summary>
        ///текст о направлении уведомления кредиторам по п.5 статьи 13 Закона о банкротстве 
        /// </summary>
        [JsonProperty("notificationCreditorsText")]
        public string NotificationCreditorsText;

        /// <summary>
        /// Kept as text, so the value is passed through without numeric checks.
        /// </summary>
        [JsonProperty("totalReviewedClaim")]
        public string TotalReviewedClaim;

        [JsonProperty("declaredAndReviewed")]
        public string DeclaredAndReviewed;

        /// <summary>
        /// количество принятых положительных решений
        /// </summary>
        [JsonProperty("decisionsWereMadeToInclude")]
        public string DecisionsWereMadeToInclude;

        /// <summary>
        ///количество принятых отрицательных решений
        /// </summary>
        [JsonProperty("decisionToRefuse")]
        public string DecisionToRefuse;
    }

}
