namespace GARTARO.CurrentClaims.Core.CreditorsSection.Models
{
    /// <summary>
    /// Totals are double, while per-creditor amounts in CurCreditorInfo are decimal, so summing
    /// creditor rows into these fields needs an explicit conversion and may lose decimal precision.
    /// </summary>
    public class CurCreditorTotals
    {
        /// <summary>
        /// Сумма требований
        /// </summary>
        public double TotalSum { get; set; }

        /// <summary>
        /// Сумма подтвержденных оплат
        /// </summary>
        public double ConfirmPayedSum { get; set; }

        /// <summary>
        /// Остаток задолженности по подтвержденным
        /// </summary>
        public double ConfirmRestSum { get; set; }

        /// <summary>
        /// Сумма неподтвержденных оплат
        /// </summary>
        public double NotConfirmPayedSum { get; set; }

        /// <summary>
        /// Остаток задолженности по неподтвержденным оплатам
        /// </summary>
        public double NotConfirmRestSum { get; set; }

        /// <summary>
        /// Сумма подтвержденных платежей в процентах
        /// </summary>
        public double ConfirmPayedPercents { get; set; }

        /// <summary>
        /// Сумма задолженности в процентах по текущим требованиям
        /// </summary>
        public double  ConfirmRestPercents { get; set; }

        /// <summary>
        /// Сумма неподтвержденных оплат в процентах
        /// </summary>
        public double NotConfirmPayedPercents { get; set; }

        /// <summary>
        /// Остаток не подтвержденных и не оплаченных в процентах
        /// </summary>
        public double NotConfirmRestPercents { get; set; }

        /// <summary>
        /// Сумма запланированных платежей
        /// </summary>
        public double PlanningSum { get; set; }
    }
}
