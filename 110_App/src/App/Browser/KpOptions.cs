/*
 * Holds six on/off switches serialized by Newtonsoft.Json under their JsonProperty keys. Five of
 * them also carry a cbKP-prefixed checkbox name on a CheckboxAttribute. Members and keys are the
 * same as in OverdueOptions, which uses the cbOD prefix instead. Properties only get and set
 * private fields that start false.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace App.Browser;

public class KpOptions : global::Reports2.SectionOptions
{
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

	[global::Reports2.CheckboxAttribute("cbKPCurrent")]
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

	/// <summary>
	/// ExcludedFromKm appears only here and in OverdueOptions. CurrentRequirements appears in those
	/// two and in NoticeOptions, but in neither the enforcement nor the income option class.
	/// </summary>
	[global::Reports2.CheckboxAttribute("cbKPExcludedFromKM")]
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

	[global::Reports2.CheckboxAttribute("cbKPReport")]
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

	[global::Reports2.CheckboxAttribute("cbKPMeetings")]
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

	[global::Reports2.CheckboxAttribute("cbKPOther")]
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
	/// The only property here without a checkbox name.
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
