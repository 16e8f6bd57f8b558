/*
 * Plain settings carriers for a data-transfer task. They hold manager data extended with an INN
 * and a datamart flag, per-procedure switches keyed by ManProcID, and the task-wide settings: the
 * procedure list, global switches, identity, sync paths and background-task settings. No behaviour
 * lives here; every property is an auto-property that keeps its default until set.
 */
using OBVEVO.Domain.DataExchange;
using System.Collections.Generic;
namespace OBVEVO.DataExchange
{
	public class DataTransferManagerInfo : global::GARTARO.Domain.ManagerInfo
	{
		public bool AllowDatamartOffert { get; set; }
		public string Inn { get; set; }
	}

	public class DataTransferProcedureInfoShort
	{
		public System.Guid ManProcID { get; set; }
		public bool AllowCTB { get; set; }
		public bool AllowSendRegistryToDatamart { get; set; }
		public bool AllowSendReportToDatamart { get; set; }
		public bool AllowSendKmToDatamart { get; set; }
		public bool AllowSendRttToDatamart { get; set; }
		public bool IsDeptorPayer { get; set; }
		public bool SendKmForBidding { get; set; }
	}

	public class DataTransferSettings
	{
		#region Common Settings for Data Transfer Task
		/// <summary>
		/// Null until assigned, so consumers must set or check it before enumerating.
		/// </summary>
		public IEnumerable<DataTransferProcedureInfoShort> Procedures { get; set; }
		public bool ShouldSaveClaims { get; set; }
		public bool SkipClaimsWithoutContactData { get; set; }
		public bool ShouldSyncWithGoogleCalendar { get; set; }
		public bool DownloadEfrsbMessage { get; set; }
		public bool AddElrolorOutcomes { get; set; }
		public bool IsConfirmedOutcomes { get; set; }
		public bool AutomationEfrsbMessageInManagerProcedureProps { get; set; }
		public bool AutomationEfrsbMessageInMeetingProps { get; set; }
		public bool AutomationEfrsbMessageInCreditorClaimAboutReceiving { get; set; }
		public bool AutomationEfrsbMessageInCreditorClaimAboutInclusion { get; set; }
		public bool GetCourtDates { get; set; }
		public bool SaveCourtDocs { get; set; }
		/// <summary>
		/// Both Guids stay Guid.Empty until set.
		/// </summary>
		public System.Guid UserId { get; set; }
		public System.Guid ManagerId { get; set; }
		public string AMAVersion { get; set; }
		public bool IsAutomatic { get; set; }
		public string LogFilePath { get; set; }
		public string Token { get; set; }
		public string ContractNumber { get; set; }
		public string ProductEdition { get; set; }
		public bool DeleteContentAfterSync { get; set; }
		public string ContentSyncPath { get; set; }
		public bool IsSendDebtorsDebt { get; set; }
		/// <summary>
		/// This task-wide flag sits beside the per-procedure one in DataTransferProcedureInfoShort.
		/// </summary>
		public bool SendKmForBidding { get; set; }

		public bool LoadControlPersons { get; set; }
		#endregion
		/// <summary>
		/// Declared outside the common region and null until assigned.
		/// </summary>
		public BackgroundTasksSettings BackgroundTasksSettings { get; set; }
	}

}
