/*
 * An owner of bank accounts that adds one for a given bank, keeps a settable main account and
 * lists all of them.
 */
using System.Collections;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBankAccounted
	{
		IBankAccount AddBankAccount(IBank b);
		IBankAccount MainBankAccount { get; set; }
		IList BankAccounts {get; }
	}
}
