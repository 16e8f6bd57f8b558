/*
 * The current settlement account section. The constructor assigns nine bank field codes and merges
 * a LegalAddressSecondary subsection, and Elements returns those nine codes plus the subsection's
 * six address codes for Company.GetFieldIds.
 */
using App.Appointments;
using App.Calendar.Refresh;
using App.Resources;
using Documents;
using System.Collections;
using System.Runtime.InteropServices;

namespace App.Items;


[Caption("Текущий расчетный счет", "Счета.Текущий")]
[ComVisible(true)]
public class CurrentSettlementAccount : BankDetailsBase
{
	/// <summary>
	/// Builds a new array on each call, and its first nine entries are the same codes the
	/// constructor assigns.
	/// </summary>
	public static long[] Elements()
	{
		long[] value = new long[9] { 276L, 277L, 278L, 282L, 281L, 485L, 486L, 488L, 546L };
		ArrayList obj = new();
		obj.AddRange(value);
		obj.AddRange(LegalAddressSecondary.AddressCodes);
		return (long[])obj.ToArray(typeof(long));
	}

	public CurrentSettlementAccount()
		: base(StringTable.CurrentAccountKey(), ToggleState.On, StringTable.CurrentAccountTitle())
	{
		AccountNumber.SetCode((object)276);
		BankName.SetCode((object)277);
		BankAddress.SetCode((object)278);
		CorrespondentAccount.SetCode((object)282);
		Bic.SetCode((object)281);
		BankInn.SetCode((object)485);
		BankKpp.SetCode((object)486);
		ClosingDate.SetCode((object)488);
		BankOgrn.SetCode((object)546);
		Merge(new LegalAddressSecondary());
	}
}
