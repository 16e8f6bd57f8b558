using OBVEVO.Domain.Registry;
using System;

namespace GARTARO.CreditorRegistry.Models
{
    /// <summary>
    /// Сокращённая информация о заявлении кредитора для отображения в таблице.
    /// </summary>
    public class CreditorStatementSectionInfo
    {
        /// <summary>
        /// Идентификатор заявления кредитора в учётной системе.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Идентификатор производства в учётной системе.
        /// </summary>
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Наименование кредитора.
        /// </summary>
        public string CreditorName { get; set; }

        /// <summary>
        /// Основание.
        /// </summary>
        public string ReasonDocName { get; set; }

        /// <summary>
        /// Сумма заявленных требований, $.
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// Дата получения заявления кредитора.
        /// </summary>
        public DateTime ReceiptDate { get; set; }

        /// <summary>
        /// Сообщение в ЕФРСБ размещено.
        /// </summary>
        public bool IsReceiveClaimEfrsbMessagePublished { get; set; }

        /// <summary>
        /// Статус заявления кредитора: направлено на проверку.
        /// </summary>
        public ReviewSentStatuses ReviewSent { get; set; }
    }
}
