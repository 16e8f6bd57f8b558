/*
 * Defines the JSON shape of registry report figures. The JsonProperty attributes fix the camelCase
 * wire names, so renaming a C# property leaves the JSON unchanged. Every value, sums and counts
 * included, is a string, so no number formatting or parsing happens here.
 */
using Newtonsoft.Json;

namespace GARTARO.Domain
{
	public class RegistryReportData
	{
		[JsonProperty("procedureType")]
		public string ProcedureType { get; set; }

		[JsonProperty("notificationCreditorsText")]
		public string NotificationCreditorsText { get; set; }

		[JsonProperty("totalReviewedClaim")]
		public string TotalReviewedClaim { get; set; }

		[JsonProperty("declaredAndReviewed")]
		public string DeclaredAndReviewed { get; set; }

		[JsonProperty("decisionsWereMadeToInclude")]
		public string DecisionsWereMadeToInclude { get; set; }

		[JsonProperty("decisionToRefuse")]
		public string DecisionToRefuse { get; set; }

		[JsonProperty("countCreditorsInclude")]
		public string CountCreditorsInclude { get; set; }

		[JsonProperty("totalSum")]
		public string TotalSum { get; set; }
	}
}
