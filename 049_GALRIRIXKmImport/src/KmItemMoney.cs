/*
 * Money item: adds money type, currency name, bank account and 1C account type to KmItem, and
 * reports kind Money; count and unit keep the base behaviour. CashMoneyImport1C and
 * BankMoneyImport1C fill it.
 */
using GALRIRIX.Interop.Application1C.Interfaces;


namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for KmItemMoney.
    /// </summary>
    public class KmItemMoney : KmItem, IKmItemMoney
    {
        #region Data

        /// <summary>
        /// Тип денежного перемещения (наличные или нет)
        /// </summary>
        private MoneyAccountType m_MoneyAccountType;
        /// <summary>
        /// Currency description from 1C, or "рубль" for cash; it may stay null for a bank item with
        /// no currency account.
        /// </summary>
        private string m_Valuta;
        /// <summary>
        /// Null for cash items.
        /// </summary>
        private IBankAccountRefItem m_BankAccount;
        /// <summary>
        /// Identifier of the 1C account type value; set only for bank items.
        /// </summary>
        private string m_typeAccount;

        #endregion


        #region Methods

        public KmItemMoney() : base() { }

        /// <summary>
        /// Тип объекта конкурсной массы
        /// </summary>
        public override typeKM TypeKM
        {
            get
            {
                return typeKM.Money;
            }

        }//TypeKM

        public MoneyAccountType MoneyType {
            get { return this.m_MoneyAccountType; }
            set { this.m_MoneyAccountType = value; }
        }// MoneyType

        public string Valuta {

            get { return this.m_Valuta; }
            set { this.m_Valuta = value; }

        }//Valuta

        public IBankAccountRefItem BankAccount {
            get { return this.m_BankAccount; }
            set { this.m_BankAccount = value; }
        }// BankAccount

        public string TypeAccount {
            get { return this.m_typeAccount; }
            set { this.m_typeAccount = value; }
        }// typeAccount

        #endregion
    }

}
