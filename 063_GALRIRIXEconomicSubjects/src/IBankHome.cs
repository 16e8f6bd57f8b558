/*
 * Creates banks inside a transaction, lists all banks, and searches them by text in portions given
 * by size and position, with a count passed by reference.
 */
using System;

using OBVEVO.Common.CS.BLL;
using System.Collections;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBankHome : IHome
	{
		IBank AddBank(ITransaction t);

		IList Banks { get; } 
		IList SearchBanks(String txt, Int32 PortionSize, Int32 Position, ref Int32 Count);
	}
}
