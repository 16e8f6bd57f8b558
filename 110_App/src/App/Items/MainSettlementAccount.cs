/*
 * The main settlement account section, the only account section built with ToggleState.Off. It
 * assigns nine bank field codes and merges a LegalAddressExtended subsection.
 */
using App.Appointments;
using App.Calendar.Refresh;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Items;


[Caption("Основной расчетный счет", "Счета.Основной")]
[ComVisible(true)]
public class MainSettlementAccount : BankDetailsBase
{
	/// <summary>
	/// Holds the same codes, in the same order, as the constructor's SetCode calls, and Company
	/// adds them only when this section's key is found.
	/// </summary>
	protected internal static long[] AccountCodes = new long[9] { 37L, 14L, 35L, 55L, 56L, 417L, 418L, 591L, 416L };

	public MainSettlementAccount()
		: base(StringTable.MainAccountKey(), ToggleState.Off, StringTable.MainAccountTitle())
	{
		AccountNumber.SetCode((object)37);
		BankName.SetCode((object)14);
		BankAddress.SetCode((object)35);
		CorrespondentAccount.SetCode((object)55);
		Bic.SetCode((object)56);
		BankInn.SetCode((object)417);
		BankKpp.SetCode((object)418);
		BankOgrn.SetCode((object)591);
		ClosingDate.SetCode((object)416);
		Merge(new LegalAddressExtended());
	}
}
