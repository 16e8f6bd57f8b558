/*
 * Read-only view of a bank record's string fields, implemented by BankRefItem.
 */
namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// contents bank object
	/// </summary>
	public interface IBankRefItem
	{
		string name {get;}
		string code{get;}
		string bik {get;}
		string legaladdress{get;}
		string phone{get;}
		string corr{get;}
	}
}
