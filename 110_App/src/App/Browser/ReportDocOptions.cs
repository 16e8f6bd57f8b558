/*
 * Holds six on/off switches serialized by Newtonsoft.Json under their JsonProperty keys. Four
 * carry a checkbox name with the cbRD prefix, while ShowFamilyStatus and IncomingOutgoingLog have
 * none. Each property is a plain get/set over a private field that starts false.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace App.Browser;

public class ReportDocOptions : global::Reports2.SectionOptions
{
	[CompilerGenerated]
	private bool showFamilyStatus;

	[CompilerGenerated]
	private bool procedureExpenses;

	[CompilerGenerated]
	private bool reportOnMeasures;

	[CompilerGenerated]
	private bool heldMeetings;

	[CompilerGenerated]
	private bool otherInfo;

	[CompilerGenerated]
	private bool incomingOutgoingLog;

	/// <summary>
	/// Its key matches ShowFamilyStatus in EnforcementOptions and IncomeOptions. Unlike those
	/// classes, this one has no procedure-term, bank-card or receipt switches beside it.
	/// </summary>
	[JsonProperty("Показывать_раздел_семейный_статус_должника")]
	public bool ShowFamilyStatus
	{
		[CompilerGenerated]
		get
		{
			return showFamilyStatus;
		}
		[CompilerGenerated]
		set
		{
			showFamilyStatus = value;
		}
	}

	/// <summary>
	/// Uses the short procedure-expenses key shared with NoticeOptions rather than the longer one
	/// in EnforcementOptions and IncomeOptions.
	/// </summary>
	[global::Reports2.CheckboxAttribute("cbRDExpense")]
	[JsonProperty("Расходы_на_процедуру")]
	public bool ProcedureExpenses
	{
		[CompilerGenerated]
		get
		{
			return procedureExpenses;
		}
		[CompilerGenerated]
		set
		{
			procedureExpenses = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbRDReport")]
	[JsonProperty("Отчет_по_мероприятиям")]
	public bool ReportOnMeasures
	{
		[CompilerGenerated]
		get
		{
			return reportOnMeasures;
		}
		[CompilerGenerated]
		set
		{
			reportOnMeasures = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbRDMeetins")]
	[JsonProperty("Проведенные_собрания")]
	public bool HeldMeetings
	{
		[CompilerGenerated]
		get
		{
			return heldMeetings;
		}
		[CompilerGenerated]
		set
		{
			heldMeetings = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbRDOther")]
	[JsonProperty("Иные_сведения")]
	public bool OtherInfo
	{
		[CompilerGenerated]
		get
		{
			return otherInfo;
		}
		[CompilerGenerated]
		set
		{
			otherInfo = value;
		}
	}

	[JsonProperty("Журнал_входящих_исходящих")]
	public bool IncomingOutgoingLog
	{
		[CompilerGenerated]
		get
		{
			return incomingOutgoingLog;
		}
		[CompilerGenerated]
		set
		{
			incomingOutgoingLog = value;
		}
	}
}
