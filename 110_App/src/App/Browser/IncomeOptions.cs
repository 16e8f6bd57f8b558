/*
 * Holds eleven on/off switches for report sections, serialized by Newtonsoft.Json under the keys
 * in their JsonProperty attributes. Its members and keys match EnforcementOptions exactly; the
 * only difference is that the four checkbox names use the cbRI prefix instead of cbUD. Each
 * property simply gets and sets its private field, with no checks and no dependency between
 * switches.
 */
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace App.Browser;

public class IncomeOptions : global::Reports2.SectionOptions
{
	/// <summary>
	/// Backing fields default to false, so any key missing from incoming JSON leaves that switch
	/// off.
	/// </summary>
	[CompilerGenerated]
	private bool showProcedureTerm;

	[CompilerGenerated]
	private bool showFamilyStatus;

	[CompilerGenerated]
	private bool showBankCards;

	[CompilerGenerated]
	private bool showMainAccountReceipts;

	[CompilerGenerated]
	private bool showCashReceipts;

	[CompilerGenerated]
	private bool livingWagePayments;

	[CompilerGenerated]
	private bool showProcedureExpenses;

	[CompilerGenerated]
	private bool reportOnMeasures;

	[CompilerGenerated]
	private bool heldMeetings;

	[CompilerGenerated]
	private bool incomingOutgoingLog;

	[CompilerGenerated]
	private bool otherInfo;

	/// <summary>
	/// The JsonProperty key, not the property name, decides which JSON entry fills this value.
	/// EnforcementOptions declares the same key separately, so editing one does not change the
	/// other.
	/// </summary>
	[JsonProperty("Показывать_раздел_срок_процедуры")]
	public bool ShowProcedureTerm
	{
		[CompilerGenerated]
		get
		{
			return showProcedureTerm;
		}
		[CompilerGenerated]
		set
		{
			showProcedureTerm = value;
		}
	}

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

	[JsonProperty("Показывать_раздел_банковские_карты_должника")]
	public bool ShowBankCards
	{
		[CompilerGenerated]
		get
		{
			return showBankCards;
		}
		[CompilerGenerated]
		set
		{
			showBankCards = value;
		}
	}

	[JsonProperty("Показывать_раздел_поступления_на_основной_счет")]
	public bool ShowMainAccountReceipts
	{
		[CompilerGenerated]
		get
		{
			return showMainAccountReceipts;
		}
		[CompilerGenerated]
		set
		{
			showMainAccountReceipts = value;
		}
	}

	[JsonProperty("Показывать_раздел_поступления_наличных_средств")]
	public bool ShowCashReceipts
	{
		[CompilerGenerated]
		get
		{
			return showCashReceipts;
		}
		[CompilerGenerated]
		set
		{
			showCashReceipts = value;
		}
	}

	/// <summary>
	/// LivingWagePayments, ReportOnMeasures, HeldMeetings and OtherInfo are the only properties
	/// here with a checkbox name; the attribute stores that string exactly as written.
	/// </summary>
	[global::Reports2.CheckboxAttribute("cbRILivingWage")]
	[JsonProperty("Выплаты_прожиточного_минимума")]
	public bool LivingWagePayments
	{
		[CompilerGenerated]
		get
		{
			return livingWagePayments;
		}
		[CompilerGenerated]
		set
		{
			livingWagePayments = value;
		}
	}

	/// <summary>
	/// This key differs from the shorter Расходы_на_процедуру key used by NoticeOptions and
	/// ReportDocOptions, so JSON carrying only that shorter key does not fill this property.
	/// </summary>
	[JsonProperty("Показывать_раздел_расходы_на_процедуру")]
	public bool ShowProcedureExpenses
	{
		[CompilerGenerated]
		get
		{
			return showProcedureExpenses;
		}
		[CompilerGenerated]
		set
		{
			showProcedureExpenses = value;
		}
	}

	[global::Reports2.CheckboxAttribute("cbRIReport")]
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

	[global::Reports2.CheckboxAttribute("cbRIMeetings")]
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

	[global::Reports2.CheckboxAttribute("cbRIOther")]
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
}
