using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Does not extend IKmItem; to get name and price, cast to KmItem or IKmItem.
    /// </summary>
    public interface IKmItemMoney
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
