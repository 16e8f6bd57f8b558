/*
 * Exposes the profile-backed settings through three settings interfaces. Each boolean flag is read
 * again from PauProfileReader.AmaProfileData on every access, so the values follow that reader's
 * cache. ProductEdition is the only value stored here.
 */
using GARTARO.Settings.Interfaces;
using GARTARO.Settings.Model;
using log4net;

namespace GARTARO.Settings.Implementation {
	internal class AmaSettings : IEditionSettings, IAMAPSettings, ISettings {
		private readonly ILog log = LogManager.GetLogger(typeof(AmaSettings));
		private DateCostDictionary _elrolorOutcomesCost;

		public ProductEditions ProductEdition { get; set; }

		public bool IsShowExportProcedureFormatFNS => PauProfileReader.AmaProfileData.IsShowExportProcedureFormatFNS;

		public bool IsShowOldAuctionSection => PauProfileReader.AmaProfileData.IsShowOldAuctionSection;

		public bool IsShowEVRONO => PauProfileReader.AmaProfileData.isShowEVRONO;

		public bool IsShowResk => PauProfileReader.AmaProfileData.IsShowResk;

		public bool IsShowRSKS => PauProfileReader.AmaProfileData.isShowRSKS;

		public bool IsShowRETPInMonitoring => PauProfileReader.AmaProfileData.isShowRETPInMonitoring;

		/// <summary>
		/// Built once per instance from the string-keyed costs and then kept. ReinitSettings does
		/// not reset it, so profile changes made later do not reach it.
		/// </summary>
		public DateCostDictionary ElrolorOutcomesCost => _elrolorOutcomesCost ?? (_elrolorOutcomesCost = new DateCostDictionary(PauProfileReader.AmaProfileData.ElrolorOutcomesCost));

		public int NewDebtorUpdateMethod => PauProfileReader.AmaProfileData.NewDebtorUpdateMethod;

		public bool BiddingOldDisable => PauProfileReader.AmaProfileData.BiddingOldDisable;

		public int EfrsbUiVersion => PauProfileReader.PauProfileModel?.EfrsbSettings?.VersionUI ?? 2;

		/// <summary>
		/// Drops only the AppSettings cache, so the flags are read from the file again on their
		/// next access.
		/// </summary>
		public void ReinitSettings() {
			PauProfileReader.ClearCache();
		}
	}
}
