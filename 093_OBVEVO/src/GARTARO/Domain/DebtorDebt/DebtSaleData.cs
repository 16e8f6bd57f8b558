/*
 * Holds the sale of a debt: sold flag, sum, date, document number, method, payment flag and notes,
 * each under a camelCase data member name.
 */
using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{
    public class DebtSaleData
    {
        [DataMember(Name = "isSold")]
        public bool IsSold { get; set; }

        [DataMember(Name = "soldSum")]
        public string SoldSum { get; set; }

        [DataMember(Name = "soldDate")]
        public string SoldDate { get; set; }

        [DataMember(Name = "soldDocNum")]
        public string SoldDocNum { get; set; }

        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        [DataMember(Name = "methodImplementation")]
        public string MethodImplementation { get; set; }

        /// <summary>
        /// Payment is tracked apart from IsSold, and no rule here links the two flags.
        /// </summary>
        [DataMember(Name = "isSalePaid")]
        public bool IsSalePaid { get; set; }

        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
    }
}
