/*
 * Read-only view of a bank account record, implemented by BankAccountRefItem.
 */
namespace GALRIRIX.KmImport 
{
    public interface IBankAccountRefItem
    {
        string name{ get;}
        string code{ get;}
        string Account{ get;}//Расчетный счет
        IBankRefItem Bank{ get;}        

    }// IBankAccountRefItem

}
