using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IDebitCredit.
	/// </summary>
	public interface IDebitCredit
	{
		/// <summary>
		/// One side of an entry.
		/// </summary>
		IAccount Account
		{
			get;
		}
		ISubconto	Subconto	(int Index);
	}
}
