using System;
using System.Collections.Generic;

namespace GARTARO.CurrentClaims.Core.CreditorsSection.Models
{
    /// <summary>
    /// One row per creditor registry entry of current claims. Amounts dated after today go only
    /// into the Planning* fields, so ClaimSum, PaidSum and ConfirmedPaidSum, and the rests and
    /// percents built from them, cover only amounts dated today or earlier.
    /// </summary>
    public class CurCreditorInfo
    {
        /// <summary>
        /// Номер по порядку
        /// </summary>
        public int Number { get; set; }

        /// <summary>
        /// ФИО кредитора (иное наименование)
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public string INN { get; set; }
        
        /// <summary>
        /// Сумма требований
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Сумма запланированных требований. В дальнейшем мы подчитываем чистую сумму требований, и запланированные суммы учитываются для отображения на странице.
        /// </summary>
        public decimal PlanningClaimSum { get; set; }
        
        /// <summary>
        /// Сумма уплаты по РТК
        /// </summary>
        public decimal PaidSum { get; set; }

        /// <summary>
        /// Сумма запланированных уплат по РТК
        /// </summary>
        public decimal PlanningPaidSum { get; set; }
        
        /// <summary>
        /// Сумма подтвержденных уплат по РТК
        /// </summary>
        public decimal ConfirmedPaidSum { get; set; }

        /// <summary>
        /// Сумма запланированных подтвержденных  уплат по РТК
        /// </summary>
        public decimal PlanningConfirmedPaidSum { get; set; }

        /// <summary>
        /// Сумма остатка
        /// </summary>
        public decimal RestSum { get; set; }
        
        /// <summary>
        /// Сумма подтвержденного остатка (может быть отрицательным)
        /// </summary>
        public decimal ConfirmedRestSum { get; set; }

        /// <summary>
        /// Процент уплаченных
        /// </summary>
        public decimal PaidPercents { get; set; }

        /// <summary>
        /// Процент подтвержденных уплат по РТК
        /// </summary>
        public decimal ConfirmedPaidPercents { get; set; }

        /// <summary>
        /// Процент остатка
        /// </summary>
        public decimal RestPercents { get; set; }
        
        /// <summary>
        /// Процент подтвержденного остатка
        /// </summary>
        public decimal ConfirmedRestPercents { get; set; }

        /// <summary>
        /// Очередь
        /// </summary>
        public int Queue { get; set; }

        /// <summary>
        /// ID реестра
        /// </summary>
        public Guid RegistryId { get; set; }

        /// <summary>
        /// Дата добавления реестра
        /// </summary>
        public DateTime DateIn { get; set; }
    }
}
