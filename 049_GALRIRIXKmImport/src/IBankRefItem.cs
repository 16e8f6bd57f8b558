/*
 * Read-only view of a bank's details, implemented by BankRefItem.
 */
namespace GALRIRIX.KmImport
{
    public interface IBankRefItem
    {
        string name{ get;}
        string code{ get;}
        string bik{ get;}
        string legaladdress{ get;}
        string phone{ get;}
        string corr{ get;}
    }
}
