/*
 * Defines the JSON shapes of the profile file for Newtonsoft.Json: a root holding an AppSettings
 * section and an EfrsbSettings section, plus the cost pairs used by the date lookup. The names in
 * the file come from the JsonProperty attributes, so renaming C# members does not change the
 * format.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace GARTARO.Settings.Model
{
	internal class PauProfileModel {
		public PauProfileAppSettings AppSettings { get; set; }

		[JsonProperty("ЕФРСБ")]
		public EfrsbModel EfrsbSettings { get; set; }
	}

	internal class PauProfileAppSettings
	{
		private Dictionary<string, ElrolorPairCost> _elrolorOutcomesCost;

		/// <summary>
		/// Absent boolean keys deserialize to false, and an absent new_debtor_update_method
		/// deserializes to 0.
		/// </summary>
		[JsonProperty("show_export_procedure_format_fns")]
		public bool IsShowExportProcedureFormatFNS { get; set; }

		[JsonProperty("show_evrono")]
		public bool isShowEVRONO { get; set; }

		[JsonProperty("show_resk")]
		public bool IsShowResk { get; set; }

		[JsonProperty("show_rsks")]
		public bool isShowRSKS { get; set; }

		[JsonProperty("show_retp_in_monitoring")]
		public bool isShowRETPInMonitoring { get; set; }

		[JsonProperty("elrolor_outcomes_cost")]
		public string ElrolorOutcomesCostData { get; set; }

		/// <summary>
		/// Parsed lazily from ElrolorOutcomesCostData, which holds a JSON object as a string. A null
		/// string yields null and is not cached, so each call parses again.
		/// </summary>
		[JsonIgnore]
		public Dictionary<string, ElrolorPairCost> ElrolorOutcomesCost {
			get {
				try {
					return _elrolorOutcomesCost ?? (ElrolorOutcomesCostData == null ? null : (_elrolorOutcomesCost = JsonConvert.DeserializeObject<Dictionary<string, ElrolorPairCost>>(ElrolorOutcomesCostData)));
				}
				catch (Exception e) {
					throw e;
				}
			}
			set {
				_elrolorOutcomesCost = value;
			}
		}

		[JsonProperty("show_old_auction_section")]
		public bool IsShowOldAuctionSection { get; set; }

		[JsonProperty("new_debtor_update_method")]
		public int NewDebtorUpdateMethod { get; set; }

		/// <summary>
		/// The key contains dots, and Newtonsoft matches it as one literal property name, not as a
		/// path.
		/// </summary>
		[JsonProperty("bidding.old.disable")]
		public bool BiddingOldDisable { get; set; }
	}

	internal class EfrsbModel
	{
		public const int DEFAULT_VERSION_UI = 2;

		/// <summary>
		/// When the key is missing from the JSON, VersionUI keeps the initializer's value of 2.
		/// This matches the fallback AmaSettings uses when the whole section is absent.
		/// </summary>
		[JsonProperty("Версия_UI")]
		public int VersionUI { get; set; } = DEFAULT_VERSION_UI;
		[JsonProperty("Стоимость_подачи_сообщения")]
		public СтоимостьПодачиСообщения CostOfSubmittingMessage { get; set; }
	}

	internal class СтоимостьПодачиСообщения
	{
		[JsonProperty("для_юр_лиц")]
		public decimal ForLegal { get; set; }

		[JsonProperty("для_физ_лиц")]
		public decimal ForPersonal { get; set; }
	}

/// <summary>
/// Cost pair read from the JSON keys company and person; a missing key leaves 0.
/// </summary>
public class ElrolorPairCost {
		[JsonProperty("company")]
		public decimal CompanyCost { get; set; }

		[JsonProperty("person")]
		public decimal PersonCost { get; set; }
	}
}
