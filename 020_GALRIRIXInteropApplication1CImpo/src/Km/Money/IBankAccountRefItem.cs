namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// content bank account object
	/// </summary>
	public interface IBankAccountRefItem
	{
		/// <summary>
		/// Bank account data for money items; Bank gives the bank itself.
		/// </summary>
		string name {get;}
		string code{get;}
		string Account {get;}
		/// <summary>
		/// bank content bank object
		/// </summary>
		IBankRefItem Bank {get;}
	}
}
