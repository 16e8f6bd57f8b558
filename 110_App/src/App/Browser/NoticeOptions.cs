/*
 * Holds seven on/off switches serialized by Newtonsoft.Json under their JsonProperty keys, six of
 * which also carry a cbN-prefixed checkbox name on a CheckboxAttribute. Every property is a plain
 * get/set over a private field that starts false, so a key absent from the JSON leaves that switch
 * off.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace App.Browser;

public class NoticeOptions : global::Reports2.SectionOptions
{
	[CompilerGenerated]
	private bool procedureExpenses;

	[CompilerGenerated]
	private bool currentRequirements;

	[CompilerGenerated]
	private bool reportOnMeasures;

	[CompilerGenerated]
	private bool heldMeetings;

	[CompilerGenerated]
	private bool otherInfo;

	[CompilerGenerated]
	private bool subsidiary;

	[CompilerGenerated]
	private bool incomingOutgoingLog;

	/// <summary>
	/// Uses the short Расходы_на_процедуру key shared with ReportDocOptions, not the
	/// Показывать_раздел_расходы_на_процедуру key of the enforcement and income classes.
	/// </summary>
	[global::Reports2.CheckboxAttribute("cbNExprense")]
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

	[global::Reports2.CheckboxAttribute("cbNCurrent")]
	[JsonProperty("Текущие_требования")]
	public bool CurrentRequirements
	{
		[CompilerGenerated]
		get
		{
			return currentRequirements;
		}
		[CompilerGenerated]
		set
		{
			currentRequirements = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbNReport")]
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

	[global::Reports2.CheckboxAttribute("cbNMeetings")]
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

	[global::Reports2.CheckboxAttribute("cbNOther")]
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

	/// <summary>
	/// Subsidiary and its key appear in no other option class here.
	/// </summary>
	[global::Reports2.CheckboxAttribute("cbNSubsidiary")]
	[JsonProperty("Субсидиарка")]
	public bool Subsidiary
	{
		[CompilerGenerated]
		get
		{
			return subsidiary;
		}
		[CompilerGenerated]
		set
		{
			subsidiary = value;
		}
	}

	/// <summary>
	/// Unlike every other property in this class, IncomingOutgoingLog has no checkbox name.
	/// </summary>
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
