/*
 * Serializable record of one expense for a procedure. It carries a decimal amount, string ids and
 * string dates, and two flags. Both booleans are false unless set.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class PublicationExpense
    {
        public string procedure_id { get; set; }
        /// <summary>
        /// Decimal keeps exact amounts with no binary rounding.
        /// </summary>
        public decimal amount { get; set; }
        public string account_group { get; set; }
        public string publish_date { get; set; }
        public string paid_date { get; set; }
        public string expense_type { get; set; }
        public string expense_purpose { get; set; }
        public string newspaper_no { get; set; }
        public string advertisement_no { get; set; }
        public bool add_to_claims { get; set; }
        public bool outcome_is_confirmed { get; set; }
    }


}
