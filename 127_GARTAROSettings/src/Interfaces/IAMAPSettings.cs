/*
 * Declares the read-only profile flags, cost table and UI version that callers query, plus
 * ReinitSettings to refresh them.
 */
using GARTARO.Settings.Model;

namespace GARTARO.Settings.Interfaces {
	public interface IAMAPSettings {
		bool IsShowExportProcedureFormatFNS { get; }

		bool IsShowOldAuctionSection { get; }

		bool IsShowEVRONO { get; }

		bool IsShowResk { get; }

		bool IsShowRSKS { get; }

		bool IsShowRETPInMonitoring { get; }

		DateCostDictionary ElrolorOutcomesCost { get; }

		int NewDebtorUpdateMethod { get; }

		bool BiddingOldDisable { get; }

		int EfrsbUiVersion { get; }

		void ReinitSettings();
   }
}
