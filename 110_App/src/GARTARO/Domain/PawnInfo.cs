using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Pledge data for one creditor claim. The claim and its registry entry are referenced by
    /// separate IDs.
    /// </summary>
    public class PawnInfo
    {
        /// <summary>
        /// Uid заявки кредитора, из DL120_IN_ELROLOR
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Uid записи с заявкой кредитора из DL120_REESTR
        /// </summary>
        public Guid RegistryId { get; set; }

        /// <summary>
        /// Примечание из DL120_IN_ELROLOR в БД кредитов
        /// </summary>
        public string PawnNote { get; set; }

        /// <summary>
        /// Сумма обеспечения из DL120_IN_ELROLOR в БД кредитов
        /// </summary>
        public decimal? PawnSum { get; set; }

        /// <summary>
        /// Договор залога из DL120_IN_ELROLOR в БД кредитов
        /// </summary>
        public string PawnContract { get; set; }
    }
}
