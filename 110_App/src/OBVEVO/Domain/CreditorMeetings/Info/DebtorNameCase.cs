/*
 * Debtor name in nominative and genitive case; both start as empty strings, not null.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
	public class DebtorNameCase
	{
		[JsonProperty("именительный")]
		public string Nominative { get; set; } = String.Empty;

		[JsonProperty("родительный")]
		public string Genitive { get; set; } = String.Empty;

	}
}
