/*
 * Defines the ReportBase subclasses. Each one pairs the common procedure rows with one extra kind
 * of payload: grouped records, a record list, a single record, a creditor meeting, a bankruptcy
 * flag, a finish model, subsidiaries or plain text. Each overrides RenderContent to pick a
 * builder, based on the message kind, the court act mode or flags on the payload. Apart from
 * FlagReport, TextReport and FinishReport, the constructors take the kind from the caller and fix
 * the mode to Unspecified. Only FinishReport can pass settings in; the others let the base
 * constructor load them from the procedure row.
 */
using System;
using System.Collections.Generic;
using CreditorRegistry;
using DataSync;
using App.Efrsb.CreditorReport;
using App.Calendar2;
using App.Resources;
using OBVEVO.Domain.ManagerProcedure;
using OBVEVO.Domain.Procedures;

namespace App.Efrsb.Messages
{
	/// <summary>
	/// Renders from a map of names to record lists. RenderContent does not look at the kind or mode
	/// and does not pass the layout row on.
	/// </summary>
	public class GroupedReport : ReportBase
	{
		private Dictionary<string, List<ProcedureRecord>> groups;

		public Dictionary<string, List<ProcedureRecord>> GetGroups()
		{
			return groups;
		}

		public void SetGroups(Dictionary<string, List<ProcedureRecord>> value)
		{
			groups = value;
		}

		public GroupedReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo,
			ProcedureCsvMessageType messageType, Dictionary<string, List<ProcedureRecord>> csvDataTables)
			: base(messageType, procedureCsvInfo, csvProcedureDTO,
				courtDictionaryInfo, CourtActKind.Unspecified)
		{
			this.SetGroups(csvDataTables);
		}

		public override string RenderContent()
		{
			return NoticeFactory.BuildGroupedNotice(GetSettings(), GetSource(), GetTemplate(), GetGroups());
		}
	}

	public class ListReport : ReportBase
	{
		/// <summary>
		/// The sequence is stored as given and is not enumerated here; the same reference is handed
		/// to the builder when rendering.
		/// </summary>
		private IEnumerable<ProcedureRecord> items;

		public IEnumerable<ProcedureRecord> GetItems()
		{
			return items;
		}

		public void SetItems(IEnumerable<ProcedureRecord> value)
		{
			items = value;
		}

		public ListReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo,
			ProcedureCsvMessageType messageType, IEnumerable<ProcedureRecord> csvDataTables)
			: base(messageType, procedureCsvInfo, csvProcedureDTO,
				courtDictionaryInfo, CourtActKind.Unspecified)
		{
			this.SetItems(csvDataTables);
		}

		public override string RenderContent()
		{
			// A creditor claims report uses its own builder; every other kind goes to the generic
			// notice builder with the same inputs.
			if (base.GetKind() == ProcedureCsvMessageType.CreditorClaimsReport)
			{
				return CreditorReportBuilder.BuildMessageText(GetSettings(), GetSource(), GetTemplate(), GetItems());
			}

			return NoticeFactory.BuildNotice(GetSettings(), GetSource(), GetTemplate(), GetItems());
		}
	}

	public class SingleReport : ReportBase
	{
		private ProcedureRecord record;

		public ProcedureRecord GetRecord()
		{
			return record;
		}

		public void SetRecord(ProcedureRecord value)
		{
			record = value;
		}

		public SingleReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo, ProcedureCsvMessageType messageType,
			ProcedureRecord csvDataTable)
			: base(messageType, procedureCsvInfo, csvProcedureDTO,
				courtDictionaryInfo, CourtActKind.Unspecified)
		{
			this.SetRecord(csvDataTable);
		}

		public override string RenderContent()
		{
			// Only the SingleRecord kind is supported. Construction succeeds with any kind, but
			// RenderContent then throws NotImplementedException.
			if (base.GetKind() == ProcedureCsvMessageType.SingleRecord)
			{
				return MessageBuilder.BuildMessage(GetSettings(), GetSource(), GetTemplate(), GetRecord());
			}

			throw new NotImplementedException(StringTable.UnsupportedMessageType());
		}
	}

	public class TypedReport : ReportBase
	{
		private DataSync.CreditorMeetingTable.CreditorMeetingRow meeting;

		/// <summary>
		/// Defaults to false when the constructor argument is omitted.
		/// </summary>
		private bool isByPlaintiff;

		public DataSync.CreditorMeetingTable.CreditorMeetingRow GetMeeting()
		{
			return meeting;
		}

		public void SetData(DataSync.CreditorMeetingTable.CreditorMeetingRow value)
		{
			meeting = value;
		}

		public bool GetIsByPlaintiff()
		{
			return isByPlaintiff;
		}

		public void SetIsByPlaintiff(bool value)
		{
			isByPlaintiff = value;
		}

		/// <summary>
		/// Every letter choice that depends on the absentee form reads the meeting row set by the
		/// constructor or by SetData.
		/// </summary>
		private bool IsAbsenteeMeeting()
		{
			return GetMeeting().IsAbsentee;
		}

		public TypedReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo, DataSync.CreditorMeetingTable.CreditorMeetingRow procedureCsvByPersonInfo,
			ProcedureCsvMessageType messageType, bool isPersonStartMessageByPlaintiffForAssetSeller = false)
			: base(messageType, procedureCsvInfo, csvProcedureDTO,
				courtDictionaryInfo, CourtActKind.Unspecified)
		{
			this.SetData(procedureCsvByPersonInfo);
			this.SetIsByPlaintiff(isPersonStartMessageByPlaintiffForAssetSeller);
		}

		public override string RenderContent()
		{
			// MeetingNotice and any kind not listed here both fall back to BuildDefaultLetter; a
			// postponement has its own two-way choice.
			switch (base.GetKind())
			{
				case ProcedureCsvMessageType.MeetingNotice:
					return BuildDefaultLetter();
				case ProcedureCsvMessageType.MeetingAgendaNotice:
					return MeetingNoticeBuilder.BuildNoticeWithAgenda(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				case ProcedureCsvMessageType.MeetingMinutes:
					return MeetingNoticeBuilder.BuildMinutesLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				case ProcedureCsvMessageType.MeetingShortNotice:
					return MeetingNoticeBuilder.BuildShortLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				case ProcedureCsvMessageType.MeetingPostponement:
					return BuildPostponedLetter();
				case ProcedureCsvMessageType.MeetingVoting:
					return MeetingNoticeBuilder.BuildVotingLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				case ProcedureCsvMessageType.MeetingSchedule:
					return MeetingNoticeBuilder.BuildScheduleLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				case ProcedureCsvMessageType.MeetingReminder:
					return MeetingNoticeBuilder.BuildReminderLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				default:
					return BuildDefaultLetter();
			}
		}

		/// <summary>
		/// Two flags give four cases. By plaintiff and absentee gives the meeting notice letter; by
		/// plaintiff and not absentee gives the invitation. Not by plaintiff and absentee gives the
		/// results letter; otherwise the invitation. So for a meeting that is not absentee, the
		/// plaintiff flag does not change the result.
		/// </summary>
		private string BuildDefaultLetter()
		{
			if (GetIsByPlaintiff())
			{
				if (IsAbsenteeMeeting())
				{
					return MeetingNoticeBuilder.BuildMeetingNoticeLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
				}

				return MeetingNoticeBuilder.BuildInvitationLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
			}

			if (IsAbsenteeMeeting())
			{
				return MeetingNoticeBuilder.BuildResultsLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
			}

			return MeetingNoticeBuilder.BuildInvitationLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
		}

		private string BuildPostponedLetter()
		{
			// An absentee meeting gets a cancellation letter; any other meeting gets a
			// postponement letter.
			if (GetMeeting().IsAbsentee)
			{
				return MeetingNoticeBuilder.BuildCancellationLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
			}

			return MeetingNoticeBuilder.BuildPostponementLetter(base.GetSource(), base.GetTemplate(), GetLayout(), GetMeeting());
		}
	}

	public class FlagReport : ReportBase
	{
		private bool isBankrupt;

		public bool GetIsBankrupt()
		{
			return isBankrupt;
		}

		public void SetIsBankrupt(bool value)
		{
			isBankrupt = value;
		}

		/// <summary>
		/// Kind and mode are fixed to CourtNotice and RemoveManager, so callers choose only the
		/// bankruptcy flag.
		/// </summary>
		public FlagReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo, bool isBankrupt)
			: base(ProcedureCsvMessageType.CourtNotice, procedureCsvInfo, csvProcedureDTO, courtDictionaryInfo,
				CourtActKind.RemoveManager)
		{
			this.SetIsBankrupt(isBankrupt);
		}

		public override string RenderContent()
		{
			return ProcedureMessageBuilder.BuildCourtNotice(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetIsBankrupt());
		}

		/// <summary>
		/// Replaces the summary built from kind and mode with one of two fixed titles, chosen by
		/// the flag.
		/// </summary>
		public override string RenderSummary()
		{
			if (GetIsBankrupt())
			{
				return StringTable.BankruptTitle();
			}

			return StringTable.NonBankruptTitle();
		}
	}

	public class FinishReport : ReportBase
	{
		private ManagerProcedureFinishModel finishModel;

		public ManagerProcedureFinishModel GetFinishModel()
		{
			return finishModel;
		}

		public void SetFinishModel(ManagerProcedureFinishModel value)
		{
			finishModel = value;
		}

		/// <summary>
		/// Unlike the other subclasses, the mode and settings come from the caller; passing
		/// settings skips loading them from the procedure row.
		/// </summary>
		public FinishReport(ProcedureCsvMessageType procedureCSVType, ManagerProcedureDataSet.ManagerProcedureRow procedureCSVData, ManagerDataSet.ManagerRow procedureCSVDTOData,
			DebtorTable.DebtorRow courtDictionaryData, ManagerProcedureFinishModel managerProcedureFinishData,
			CourtActKind messageMode = CourtActKind.Unspecified,
			OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo efrsbMessageInfo = null) : base(procedureCSVType,
			procedureCSVData, procedureCSVDTOData, courtDictionaryData, messageMode, efrsbMessageInfo)
		{
			this.SetFinishModel(managerProcedureFinishData);
		}

		/// <summary>
		/// Each special mode uses its dedicated builder only when the finish model is in the
		/// matching state; otherwise, and for any other mode, the generic message is built. For
		/// example, mode DischargeDenied with status Completed but a release type other than
		/// NotAccepted falls back to the default message.
		/// </summary>
		public override string RenderContent()
		{
			CourtActKind modeMessage = base.GetMode();
			string text;
			switch (modeMessage)
			{
				case CourtActKind.TerminateProceedings:
					// The finish model is read only in these mode branches; for any mode handled
					// by default it is never touched.
					if (GetFinishModel().ProcedureFinishStatus == ProcedureFinishStatus.ProductionFinished)
					{
						text = ProcedureMessageBuilder.BuildCourtMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetFinishModel());
					}
					else
					{
						text = BuildDefaultMessage();
					}

					break;
				case CourtActKind.DischargeDenied:
					if (GetFinishModel().ProcedureFinishStatus == ProcedureFinishStatus.Completed &&
					    GetFinishModel().ReleaseType == ReleaseType.NotAccepted)
					{
						text = ProcedureMessageBuilder.BuildCourtDecisionMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetFinishModel());
					}
					else
					{
						text = BuildDefaultMessage();
					}

					break;
				// Both completion modes share one status check and one builder.
				case CourtActKind.CompleteRestructuring:
				case CourtActKind.CompleteAssetSale:
					if (GetFinishModel().ProcedureFinishStatus == ProcedureFinishStatus.Completed)
					{
						text = ProcedureMessageBuilder.BuildResolutionMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetFinishModel());
					}
					else
					{
						text = BuildDefaultMessage();
					}

					break;
				default:
					text = BuildDefaultMessage();
					break;
			}

			return text;
		}

		/// <summary>
		/// Gives the same text that the base RenderContent would build.
		/// </summary>
		private string BuildDefaultMessage()
		{
			return ProcedureMessageBuilder.BuildMessageByType(base.GetKind(), base.GetMode(), GetSettings(), GetSource(), GetTemplate(), GetLayout());
		}
	}

	public class SubsidiaryReport : ReportBase
	{
		private List<SubsidiaryInfo> subsidiaries;

		public List<SubsidiaryInfo> GetSubsidiaries()
		{
			return subsidiaries;
		}

		public void SetSubsidiaries(List<SubsidiaryInfo> value)
		{
			subsidiaries = value;
		}

		public SubsidiaryReport(ProcedureCsvMessageType messageType, ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo,
			List<SubsidiaryInfo> subsidiariesInfo)
			: base(messageType, procedureCsvInfo, csvProcedureDTO,
				courtDictionaryInfo, CourtActKind.Unspecified)
		{
			this.SetSubsidiaries(subsidiariesInfo);
		}

		public override string RenderContent()
		{
			// Four kinds map to their own builders, and SubsidiaryText uses a separate builder
			// class. Any other kind gets the same output as SubsidiaryInfo.
			switch (base.GetKind())
			{
				case ProcedureCsvMessageType.SubsidiaryInfo:
					return ProcedureMessageBuilder.BuildSubsidiaryMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetSubsidiaries());
				case ProcedureCsvMessageType.SubsidiaryGroups:
					return ProcedureMessageBuilder.BuildSubsidiaryGroupsMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetSubsidiaries());
				case ProcedureCsvMessageType.SubsidiaryFull:
					return ProcedureMessageBuilder.BuildSubsidiaryFullMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetSubsidiaries());
				case ProcedureCsvMessageType.SubsidiaryText:
					return SubsidiaryReportBuilder.BuildMessageText(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetSubsidiaries());
				default:
					return ProcedureMessageBuilder.BuildSubsidiaryMessage(GetSettings(), GetSource(), GetTemplate(), GetLayout(), GetSubsidiaries());
			}
		}
	}

	public class TextReport : ReportBase
	{
		private string text;

		public string GetText()
		{
			return text;
		}

		public void SetText(string value)
		{
			text = value;
		}

		public TextReport(ManagerProcedureDataSet.ManagerProcedureRow procedureCsvInfo, ManagerDataSet.ManagerRow csvProcedureDTO, DebtorTable.DebtorRow courtDictionaryInfo, string csvText)
			: base(ProcedureCsvMessageType.FreeText, procedureCsvInfo, csvProcedureDTO, courtDictionaryInfo,
				CourtActKind.Unspecified)
		{
			this.SetText(csvText);
		}

		public override string RenderContent()
		{
			// Returns the stored text exactly as given, without using the settings or rows. The
			// summary still comes from the base, formatted for FreeText.
			return GetText();
		}
	}
}
