using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassPayment
{
    /// <summary>
    /// Информация создание мест.погашения
    /// </summary>
    public class MassRepaymentInfo
    {
        /// <summary>
        /// Тип исхода создания
        /// </summary>
        public MassPaymentCreatingOutcomeType CreatingOutcomeType { get; set; }

        /// <summary>
        /// Счет 
        /// </summary>
        public MassPaymentAccountInfo SelectedAccount { get; set; }

        /// <summary>
        /// Группа счетов
        /// </summary>
        public MassPaymentAccountGroupInfo SelectedAccountGroup { get; set; }

        /// <summary>
        /// Дата мест.погашения
        /// </summary>
        public DateTime RepaymentDate { get; set; }

        /// <summary>
        /// Требования
        /// </summary>
        public List<MassPaymentClaimInfo> Claims { get; set; }
    }
}
