/*
 * Records whether and how a debt was sold. The flag and the string sum, date and document number
 * are independent, with no parsing or consistency checks.
 */
using System;

namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Долг продан
    /// </summary>
    public class DebtSaleData
    {
        public Boolean IsSold
        {
            get;
            set;
        }

        public String SoldSum
        {
            get;
            set;
        }

        public String SoldDate
        {
            get;
            set;
        }

        public String SoldDocNum
        {
            get;
            set;
        }

        public String Notes
        {
            get;
            set;
        }
    }
}
