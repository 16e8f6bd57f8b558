using System;
using System.Collections.Generic;

namespace Accounts
{
    /// <summary>
    /// Данные по порядку погашения.
    /// </summary>
    public class RepaymentItem
    {
        /// <summary>
        /// Дата выплаты.
        /// </summary>
        [Newtonsoft.Json.JsonIgnoreAttribute]
        private System.Nullable<System.DateTime> date;

        /// <summary>
        /// Сумма выплаты из repaymentform.
        /// </summary>
        private double sum;

        /// <summary>
        /// Id-входящего платежа.
        /// </summary>
        private System.Nullable<System.Guid> incomeId;

        /// <summary>
        /// Сумма выплаты.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("sum")]
        public double GetSum
        {
            get
            {
                return sum;
            }

            set
            {
                sum = value;
            }
        }

        /// <summary>
        /// Дата выплаты без учёта времени.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("date")]
        [Newtonsoft.Json.JsonConverterAttribute(typeof(App.DocumentScanning.JsonConverters.DateJsonConverter))]
        public System.Nullable<System.DateTime> Date
        {
            // Always returns the date part only: a value at 15:30 comes back as midnight of the
            // same day. The stored field keeps the time.
            get
            {
                if (!date.HasValue)
                {
                    return default(System.Nullable<System.DateTime>);
                }

                return new System.Nullable<System.DateTime>(date.GetValueOrDefault().Date);
            }

            set
            {
                date = value;
            }
        }

        /// <summary>
        /// Привязка к поступлению.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("idIncome")]
        public System.Nullable<System.Guid> GetIncomeId
        {
            get
            {
                return incomeId;
            }

            set
            {
                incomeId = value;
            }
        }
    }
}
