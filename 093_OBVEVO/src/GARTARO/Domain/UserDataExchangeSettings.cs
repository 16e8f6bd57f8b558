/*
 * Per-user data exchange options whose defaults come from property initializers, so a new instance
 * is fully set up except for BackgroundTasksSettings, which stays null until assigned.
 */
using OBVEVO.Domain.DataExchange;

namespace GARTARO.Domain
{
	public class UserDataExchangeSettings
	{
		#region const states 
		/// <summary>
		/// Shared true default for the options that start enabled; changing it switches every
		/// option initialized from it at once.
		/// </summary>
		private const bool DEFAULT_VALUE = true;
		/// <summary>
		/// 3600 is the starting value of BackgroundWithoutConflictInterval; no range check is
		/// applied to it here.
		/// </summary>
		private const int BG_WITHOUT_CONFLICT_INTERVAL_DEFAULT_VALUE = 3600;
		/// <summary>
		/// The start and finish of the full background run are kept as "HH:mm" text and are not
		/// parsed or checked in this class, so any string is accepted.
		/// </summary>
		private const string BG_FULL_START_TIME_DEFAULT_VALUE = "02:00";
		private const string BG_FULL_FINISH_TIME_DEFAULT_VALUE = "04:00";
		#endregion

		public bool ShouldSaveClaims { get; set; } = false;
		public bool SkipClaimsWithoutContactData { get; set; } = false;
		public bool SendCourtDatesToGoogleCalendar { get; set; } = DEFAULT_VALUE;
		public bool DownloadEfrsbMessage { get; set; } = DEFAULT_VALUE;
		public bool AddElrolorOutcomes { get; set; } = DEFAULT_VALUE;
		public bool IsConfirmedOutcomes { get; set; } = false;
		public bool AutomationEfrsbMessageInManagerProcedureProps { get; set; } = DEFAULT_VALUE;
		public bool AutomationEfrsbMessageInMeetingProps { get; set; } = DEFAULT_VALUE;
		public bool AutomationEfrsbMessageInCreditorClaimAboutReceiving { get; set; } = DEFAULT_VALUE;
		public bool AutomationEfrsbMessageInCreditorClaimAboutInclusion { get; set; } = DEFAULT_VALUE;
		public bool GetCourtDates { get; set; } = false;
		public bool SaveCourtDocs { get; set; } = false;
		public bool HaveSeenOffertsForm { get; set; } = false;
		public bool IsUseBackground { get; set; } = false;
		public bool IsUseBackgroundWithoutConflict { get; set; } = DEFAULT_VALUE;
		public int BackgroundWithoutConflictInterval { get; set; } = BG_WITHOUT_CONFLICT_INTERVAL_DEFAULT_VALUE;
		public bool IsUseBackgroundFull { get; set; } = DEFAULT_VALUE;
		public string BackgroundFullStartTime { get; set; } = BG_FULL_START_TIME_DEFAULT_VALUE;
		public string BackgroundFullFinishTime { get; set; } = BG_FULL_FINISH_TIME_DEFAULT_VALUE;
		public bool DeleteContentAfterSync { get; set; } = false;
		/// <summary>
		/// Holds an empty string, not null, when no path has been set.
		/// </summary>
		public string ContentSyncPath { get; set; } = string.Empty;
		public bool SendKmForBidding { get; set; } = DEFAULT_VALUE;
		public bool LoadControlPersons { get; set; } = DEFAULT_VALUE;
		public BackgroundTasksSettings BackgroundTasksSettings { get; set; }
    }
}
