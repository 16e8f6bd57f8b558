/*
 * Receivable item that the debtor import fills in. It adds settable address, INN, account and date
 * properties to the common item and reports the fixed type Debtor.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
    /// <summary> Описывает дебиторскую задолженность для импорта из 1С.
    ///  </summary>
    public class KmItemDebtorDebt : KmItem, IKmItemDebtorDebt
    {	
        #region Поля
        private string m_Adress;
        private string m_INN;
        private DateTime m_DebtDate;
        /// <summary>
        /// BuhAccount is settable here but is not in IKmItemDebtorDebt, so only code holding the
        /// concrete type can reach it.
        /// </summary>
        private string m_BuhAccount;
		
		#endregion

        public KmItemDebtorDebt()
        {
        }

        #region IKmItemDebtorDebt Members

        public string Adress
        {
            get
            {
                return this.m_Adress;
            }
            set
            {
                this.m_Adress = value;
            }
        }

        public string BuhAccount
        {
            get
            {
                return this.m_BuhAccount;
            }
            set
            {
                this.m_BuhAccount = value;
            }
        }

        public string INN
        {
            get
            {
                return this.m_INN;
            }
            set
            {
                this.m_INN = value;
            }
        }

        /// <summary>
        /// Holds default(DateTime), that is DateTime.MinValue, until set; DebtorImport1C never sets
        /// it.
        /// </summary>
        public DateTime DebtDate
        {
            get { return this.m_DebtDate; }
            set { this.m_DebtDate = value; }
        }
        #endregion

        public override typeKM TypeKM
        {
            get
            {
                return typeKM.Debtor;
            }
        }

        /// <summary>
        /// Receivables have no unit, so the unit is always an empty string.
        /// </summary>
        public override string CountUnit
        {
            get
            {
                return String.Empty;
            }
        }

        /// <summary>
        /// Fixed at 1 for each debtor whatever its balance, so summing Count over debtor items
        /// counts them.
        /// </summary>
        public override double Count
        {
            get
            {
                return 1;
            }
        }

    }
}
