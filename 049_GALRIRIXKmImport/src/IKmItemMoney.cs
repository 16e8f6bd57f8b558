using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Money-specific fields over the common IKmItem ones (name, price).
    /// </summary>
    public interface IKmItemMoney : IKmItem
    {

        #region Methods

        /// <summary>
        /// Тип денежного перемещения (наличные или нет)
        /// </summary>
        MoneyAccountType MoneyType{ get;}
        
        /// <summary>
        /// Currency name, "рубль" for cash.
        /// </summary>
        string Valuta{get;}

        IBankAccountRefItem BankAccount{ get;}
        //Тип счета (из 1С)
        string TypeAccount{ get;}
        #endregion 

        
    }

}
