/*
 * Records whether a debt was sold and, if so, the sale sum, date, document number and notes. All
 * four detail fields are strings and every property is a bare pass-through. A new instance has
 * IsSold false and null details, and nothing clears the details if IsSold is later set back to
 * false.
 */
using System.Runtime.Serialization;

namespace GARTARO.Data.CS.DebitorDebt.Model
{
    public class DebtSaleData
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool _IsSold;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _SoldSum;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _SoldDate;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _SoldDocNum;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _Notes;

        [DataMember(Name = "isSold")]
        public bool IsSold
        {
            get => _IsSold;
            set => _IsSold = value;
        }

        /// <summary>
        /// The sum is kept as text, so any total across sold debts must parse it first.
        /// </summary>
        [DataMember(Name = "soldSum")]
        public string SoldSum
        {
            get => _SoldSum;
            set => _SoldSum = value;
        }

        [DataMember(Name = "soldDate")]
        public string SoldDate
        {
            get => _SoldDate;
            set => _SoldDate = value;
        }

        [DataMember(Name = "soldDocNum")]
        public string SoldDocNum
        {
            get => _SoldDocNum;
            set => _SoldDocNum = value;
        }

        [DataMember(Name = "notes")]
        public string Notes
        {
            get => _Notes;
            set => _Notes = value;
        }
    }
}
