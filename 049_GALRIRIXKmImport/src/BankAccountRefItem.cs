/*
 * Plain settable record of a bank account: name, code, account number and the owning bank.
 * BankMoneyImport1C fills one per bank account and hangs it on the money item's BankAccount.
 */
namespace GALRIRIX.KmImport 
{
    public class BankAccountRefItem : IBankAccountRefItem
    {
        public BankAccountRefItem() { }

        #region IBankAccountRefItem Members

        private string m_name;
        public string name {
            get { return this.m_name; }
            set { this.m_name = value; }
        }

        private string m_code;
        public string code {
            get { return this.m_code; }
            set { this.m_code = value; }
        }
        private string m_Account;
        /// <summary>
        /// Расчетный счет
        /// </summary>
        public string Account {
            get { return this.m_Account; }
            set { this.m_Account = value; }
        }
        /// <summary>
        /// BankMoneyImport1C stores a new BankRefItem here for each account it imports.
        /// </summary>
        private IBankRefItem m_Bank;

        /// <summary>
        /// Банк
        /// </summary>
        public IBankRefItem Bank {
            get { return this.m_Bank; }
            set { this.m_Bank = value; }
        }

        #endregion
    }
}
