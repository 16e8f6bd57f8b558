/*
 * The secondary settlement account section. It assigns the nine bank field codes listed in
 * AccountCodes and merges a LegalAddress subsection, the same address form that DepositAccount
 * uses.
 */
using App.Appointments;
using App.Calendar.Refresh;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Items;


[Caption("Неосновной расчетный счет", "Счета.Неосновной")]
[ComVisible(true)]
public class SecondarySettlementAccount : BankDetailsBase
{
	/// <summary>
	/// Company.GetFieldIds adds this array only when ContainsText finds the secondary account key.
	/// </summary>
	protected internal static long[] AccountCodes = new long[9] { 273L, 274L, 275L, 280L, 279L, 414L, 415L, 582L, 413L };

	public SecondarySettlementAccount()
		: base(StringTable.SecondaryAccountKey(), ToggleState.On, StringTable.SecondaryAccountTitle())
	{
		AccountNumber.SetCode((object)273);
		BankName.SetCode((object)274);
		BankAddress.SetCode((object)275);
		CorrespondentAccount.SetCode((object)280);
		Bic.SetCode((object)279);
		BankInn.SetCode((object)414);
		BankKpp.SetCode((object)415);
		BankOgrn.SetCode((object)582);
		ClosingDate.SetCode((object)413);
		Merge(new LegalAddress());
	}
}
