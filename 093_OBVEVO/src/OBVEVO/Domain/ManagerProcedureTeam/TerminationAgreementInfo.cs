using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.ManagerProcedureTeam {
	/// <summary>
	/// Информация о договоре на управление предприятием, об управляющих и об аренде имущества
	/// </summary>
	public class TerminationAgreementInfo {
		/// <summary>
		/// The dates are nullable, so an absent date stays null instead of becoming
		/// DateTime.MinValue.
		/// </summary>
		[JsonProperty("name")]
		public string Name { get; set; }

		[JsonProperty("number")]
		public string Number { get; set; }

		/// <summary>
		/// The key "agreementdate" is all lowercase, unlike "effectiveDate", and must match the
		/// stored JSON exactly.
		/// </summary>
		[JsonProperty("agreementdate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? AgreementDate { get; set; }

		[JsonProperty("effectiveDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? EffectiveDate { get; set; }

		[JsonProperty("notes")]
		public string Notes { get; set; }
	}
}
