/*
 * COM-visible enum naming sections of a balance sheet and a profit-and-loss report, each with a
 * Russian Description caption for display.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace App.Storage
{
	/// <summary>
	/// Members take implicit values from 0 upward, so inserting one shifts every later value that
	/// COM callers see.
	/// </summary>
	[ComVisible(true)]
	public enum BalanceSection
	{
		[Description("Актив")]
		Assets,
		[Description("Пасив")]
		Liabilities,
		[Description("Баланс")]
		Balance,
		[Description("I. Внеоборотные активы")]
		NoncurrentAssets,
		[Description("II. Оборотные активы")]
		CurrentAssets,
		/// <summary>
		/// Balance, BalanceTotal and BalanceClosing share one caption, so looking up a member by
		/// its caption cannot tell them apart.
		/// </summary>
		[Description("Баланс")]
		BalanceTotal,
		[Description("III. Капитал и резервы")]
		EquityAndReserves,
		[Description("IV. Долгосрочные обязательства")]
		LongTermLiabilities,
		[Description("V. Краткосрочные обязательства")]
		ShortTermLiabilities,
		[Description("Баланс")]
		BalanceClosing,
		[Description("Отчет о прибылях и убытках")]
		ProfitAndLossReport,
		[Description("I. Финансовые результаты")]
		FinancialResults,
		[Description("Справочно")]
		Reference,
		[Description("Упрощенная форма")]
		SimplifiedForm
	}
}
