/*
 * Plain settable record of a bank's details; BankMoneyImport1C fills name, bik, legaladdress,
 * phone and corr from the 1C bank reference and attaches it to a BankAccountRefItem.
 */
namespace GALRIRIX.KmImport
{
    public class BankRefItem : IBankRefItem
    {
        #region IBankRefItem Members

        public BankRefItem() { }
        private string m_name;
        public string name {
            get { return this.m_name; }
            set { this.m_name = value; }
        }

        /// <summary>
        /// Receives the bank reference's Code in BankMoneyImport1C.
        /// </summary>
        private string m_bik;
        public string bik {
            get { return this.m_bik; }
            set { this.m_bik = value; }
        }

        /// <summary>
        /// Filled from the bank's address attribute as returned, without trimming.
        /// </summary>
        private string m_legaladdress;
        public string legaladdress {
            get { return this.m_legaladdress; }
            set { this.m_legaladdress = value; }
        }

        private string m_phone;
        public string phone {
            get { return this.m_phone; }
            set { this.m_phone = value; }
        }

        private string m_corr;
        /// <summary>
        /// Корреспондентcкий счет
        /// </summary>
        public string corr {
            get { return this.m_corr; }
            set { this.m_corr = value; }
        }

        /// <summary>
        /// Not assigned by BankMoneyImport1C, so it stays null for imported banks.
        /// </summary>
        private string m_code;
        public string code {
            get { return this.m_code; }
            set { this.m_code = value; }
        }
        #endregion
    }
}
