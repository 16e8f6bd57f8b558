using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// The comments map each property to a column of the payment history table. Date and money
    /// fields are nullable, so an empty cell stays null instead of becoming zero or a default date.
    /// </summary>
    public class CreditorClaimHistoryInfo
    {
        /// <summary>
        ///  Первый столбец: комментарий
        /// </summary>
        public string Comment { set; get; }

        /// <summary>
        /// Второй и третий столбцы: дата оплаты
        /// </summary>
        public DateTime? DatePaid { set; get; }

        /// <summary>
        /// Второй и третий столбцы: дата поступления оплаты
        /// </summary>
        public DateTime? PaidDateIn { set; get; }

        /// <summary>
        /// Четвертый столбец: сумма оплаты
        /// </summary>
        public decimal? SumPaid { set; get; }

        /// <summary>
        /// Пятый столбец: примечание
        /// </summary>
        public string HistoryNote { set; get; }

        /// <summary>
        /// Шестой столбец: процент
        /// </summary>
        public decimal? Percent { set; get; }



    }
}
