/*
 * Holds six on/off switches serialized by Newtonsoft.Json under their JsonProperty keys; five also
 * carry a checkbox name with the cbOD prefix. Members and keys mirror KpOptions one for one.
 * Editing a key in one class leaves the other still reading the old key.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace App.Browser;

public class OverdueOptions : global::Reports2.SectionOptions
{
	/// <summary>
	/// Backing fields start false, and each is touched only by its own property.
	/// </summary>
	[CompilerGenerated]
	private bool currentRequirements;

	[CompilerGenerated]
	private bool excludedFromKm;

	[CompilerGenerated]
	private bool reportOnMeasures;

	[CompilerGenerated]
	private bool heldMeetings;

	[CompilerGenerated]
	private bool otherInfo;

	[CompilerGenerated]
	private bool incomingOutgoingLog;

	[global::Reports2.CheckboxAttribute("cbODCurrent")]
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

	[global::Reports2.CheckboxAttribute("cbODExcludedFromKM")]
	[JsonProperty("Исключения_из_км")]
	public bool ExcludedFromKm
	{
		[CompilerGenerated]
		get
		{
			return excludedFromKm;
		}
		[CompilerGenerated]
		set
		{
			excludedFromKm = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbODReport")]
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

	[global::Reports2.CheckboxAttribute("cbODMeetings")]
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

	[global::Reports2.CheckboxAttribute("cbODOther")]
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
	/// The one property here without a checkbox name, as in KpOptions and NoticeOptions.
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
