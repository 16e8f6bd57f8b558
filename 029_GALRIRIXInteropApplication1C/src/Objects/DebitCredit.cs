/*
 * Wraps a late-bound debit or credit object, exposing its account and numbered subcontos through
 * BaseObject.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects {
	class DebitCredit:BaseObject,IDebitCredit 
	{
		private Account acc_cash = null;
		
		public DebitCredit(object parent):base(parent) {}
		
		public IAccount Account {
			get {
				if(acc_cash == null)
                    acc_cash = new Account(this);
				// Same cached-wrapper pattern: every read re-points one Account child.
				return (IAccount)acc_cash.Update(GetProperty("Account"));
			}
		}

		public ISubconto Subconto(int Index) {
			return (ISubconto)new Subconto(this).Update(InvokeMethod("Subconto",Index));
		}
	}
}
