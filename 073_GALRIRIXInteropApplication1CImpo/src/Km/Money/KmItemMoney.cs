/*
 * Money item with settable type, currency, account type and bank account over the common item,
 * reporting its kind as Money.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    class KmItemMoney : KmItem, IKmItemMoney
    {	
        #region ПОЛЯ
			/// <summary>
			/// Holds CASH, the enum's zero value, until set; the string and bank fields start as
			/// null.
			/// </summary>
			private MoneyAccountType _MoneyType;
            private String _Valuta;
            private String _TypeAccount;
            private IBankAccountRefItem _bank;
        #endregion ПОЛЯ

        public KmItemMoney()
        {
        }

        public override typeKM TypeKM
        {
            get { return typeKM.Money; }
        }

        public MoneyAccountType MoneyType
        {
            get { return _MoneyType; }
            set { _MoneyType = value; }
        }

        public string Valuta
        {
            get { return _Valuta; }
            set { _Valuta = value; }
        }

        public IBankAccountRefItem BankAccount
        {
            get { return _bank; }
            set { _bank = value; }
        }

        public string TypeAccount
        {
            get { return _TypeAccount; }
            set { _TypeAccount = value; }
        }
    }
}
