/*
 * Carries one case's data for JSON: a DebtorRecord, two strings, five whole-number amounts and one
 * decimal amount. Newtonsoft.Json maps each property through the key in its JsonPropertyAttribute,
 * and those keys do not follow the property names, so trace a value by its key rather than its
 * name. The class does no arithmetic or checks; every property just stores what it is given.
 */
namespace Reports2;

public class CaseData
{
	/// <summary>
	/// Stays null until it is set or filled from the Лицо представлявшее должника key; the same
	/// holds for the two string fields.
	/// </summary>
	private global::App.Forms2.DebtorRecord procedure;

	private string caseNumber;

	private string courtName;

	/// <summary>
	/// The five long fields hold whole numbers only and start at zero; none of them is derived from
	/// another.
	/// </summary>
	private long income;

	private long expenses;

	private long balance;

	private long deposit;

	private long reserve;

	private decimal total;

	[Newtonsoft.Json.JsonPropertyAttribute("Лицо представлявшее должника")]
	public global::App.Forms2.DebtorRecord Procedure
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return procedure;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			procedure = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Мероприятия")]
	public string CaseNumber
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return caseNumber;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			caseNumber = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Разночтения")]
	public string CourtName
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return courtName;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			courtName = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Вознаграждение")]
	public long Income
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return income;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			income = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Текущие")]
	public long Expenses
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return expenses;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			expenses = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Реестровые")]
	public long Balance
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return balance;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			balance = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Залоги")]
	public long Deposit
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return deposit;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			deposit = value;
		}
	}

	[Newtonsoft.Json.JsonPropertyAttribute("Погашенные")]
	public long Reserve
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return reserve;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			reserve = value;
		}
	}

	/// <summary>
	/// Total is the only decimal amount and is stored as given; nothing here computes it from
	/// Income, Expenses, Balance, Deposit or Reserve.
	/// </summary>
	[Newtonsoft.Json.JsonPropertyAttribute("За_проведение_анализа")]
	public decimal Total
	{
		[System.Runtime.CompilerServices.CompilerGenerated]
		get
		{
			return total;
		}
		[System.Runtime.CompilerServices.CompilerGenerated]
		set
		{
			total = value;
		}
	}
}
