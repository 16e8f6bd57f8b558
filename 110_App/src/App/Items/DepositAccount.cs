/*
 * The deposit account section, which assigns the nine bank field codes listed in AccountCodes and
 * merges a LegalAddress subsection whose codes are not part of AccountCodes.
 */
using App.Appointments;
using App.Calendar.Refresh;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Items;


[Caption("Счет для задатков", "Счета.Задатки")]
[ComVisible(true)]
public class DepositAccount : BankDetailsBase
{
	/// <summary>
	/// Holds the same set of codes as the constructor's SetCode calls, where the correspondent
	/// account gets 767 and the BIC gets 766.
	/// </summary>
	protected internal static long[] AccountCodes = new long[9] { 763L, 764L, 765L, 766L, 767L, 768L, 769L, 771L, 772L };

	public DepositAccount()
		: base(StringTable.DepositAccountKey(), ToggleState.On, StringTable.DepositAccountTitle())
	{
		AccountNumber.SetCode((object)763);
		BankName.SetCode((object)764);
		BankAddress.SetCode((object)765);
		CorrespondentAccount.SetCode((object)767);
		Bic.SetCode((object)766);
		BankInn.SetCode((object)768);
		BankKpp.SetCode((object)769);
		BankOgrn.SetCode((object)772);
		ClosingDate.SetCode((object)771);
		Merge(new LegalAddress());
	}
}
