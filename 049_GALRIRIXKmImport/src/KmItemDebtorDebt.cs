/*
 * Debtor debt item: adds address, INN, debt date and bookkeeping account to KmItem, and reports
 * kind DebtorDepts, a count of 1 and an empty unit.
 */
using System;

namespace GALRIRIX.KmImport
{
    public class KmItemDebtorDebt : KmItem, IKmItemDebtorDebt
    {
        #region Data

        private string m_Adress;
        private string m_INN;
        /// <summary>
        /// DebtorDeptsImport1C does not set this, so imported debtors keep default(DateTime).
        /// </summary>
        private DateTime m_DebtDate;//дата задоволенности за дебитором
        /// <summary>
        /// Not filled by DebtorDeptsImport1C.
        /// </summary>
        private string m_BuhAccount;

        #endregion

        #region Methods

        public KmItemDebtorDebt() : base() { }

        /// <summary>
        /// Адрес
        /// </summary>
        public string Adress {
            get { return this.m_Adress; }
            set { this.m_Adress = value; }
        } // Adress

        public string BuhAccount {
            get { return m_BuhAccount; }
            set { m_BuhAccount = value; }
        }// BuhAccount

        /// <summary>
        /// ИНН
        /// </summary>
        public string INN {
            // Holds only the part before any separator when filled by DebtorDeptsImport1C.
            get { return this.m_INN; }
            set { this.m_INN = value; }
        } // INN

        /// <summary>
        /// Дата задоолженности дебитором 
        /// </summary>
        public DateTime DebtDate {
            get { return this.m_DebtDate; }
            set { this.m_DebtDate = value; }
        } // DebtDate

        public override typeKM TypeKM
        {
            get
            {
                return typeKM.DebtorDepts;
            }

        }// TypeKM

        /// <summary>
        /// Always empty; values set through the inherited setter are never returned.
        /// </summary>
        public override string CountUnit
        {
            get
            {
                return string.Empty;
            }
        }// CountUnit

        /// <summary>
        /// Always 1, regardless of what is assigned through the inherited setter.
        /// </summary>
        public override double Count
        {
            get
            {
                return 1;
            }

        }// Count

        #endregion
    }

}
