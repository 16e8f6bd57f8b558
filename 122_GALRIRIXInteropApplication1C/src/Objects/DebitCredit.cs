/*
 * Wraps a COM value that exposes an Account property and a Subconto method. Account re-points one
 * cached Account child on every read. Subconto(Index) creates a new child wrapper per call and
 * registers it under this object.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	internal class DebitCredit : BaseObject, Interfaces.IDebitCredit
	{
		private Account acc_cash = null;

		#region Constructor
		public DebitCredit(object parent)
			: base(parent)
		{

		}
		#endregion Constructor

		#region Attributes
		public Interfaces.IAccount Account
		{
			get 
			{ 
				if (acc_cash == null) 
					acc_cash = new Account(this); 
				return (Interfaces.IAccount)acc_cash.Update(GetProperty("Account")); 
			}
		}
		#endregion Attributes

		public Interfaces.ISubconto Subconto (int Index)
		{
			return (Interfaces.ISubconto)new Subconto(this).Update(InvokeMethod("Subconto", Index));
		}
	}
}
