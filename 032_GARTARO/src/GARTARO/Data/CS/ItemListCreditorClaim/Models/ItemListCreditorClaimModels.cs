using System;

namespace GARTARO.Data.CS.ItemListCreditorClaim.Models
{
    /// <summary>
    /// Информация о лоте и требовании кредитора
    /// </summary>
    public class ItemAndClaimInfoModel : BaseItemListCreditorClaimModel
    {
        /// <summary>
        /// Очередь требования
        /// </summary>
        public int ClaimQueue { get; set; }

        /// <summary>
        /// Заявитель
        /// </summary>
        public string ClaimCreditor { get; set; }

        /// <summary>
        /// Основание (предмет требования)
        /// </summary>
        public string ClaimAppointment { get; set; }

        /// <summary>
        /// Сумма заявленных требований
        /// </summary>
        public decimal ClaimAmount { get; set; }

        /// <summary>
        /// Дата требования
        /// </summary>
        public DateTime ClaimDate { get; set; }

        /// <summary>
        /// Сумма погашения требований кредиторов
        /// </summary>
        public decimal HistPaid { get; set; }
    }

    /// <summary>
    /// Shared key pair of one claim and one lot; ItemAndClaimInfoModel adds the claim details on
    /// top, so each instance describes a single claim paired with a single lot.
    /// </summary>
    public class BaseItemListCreditorClaimModel
    {
        /// <summary>
        /// Идентификатор требования
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Идентификатор лота
        /// </summary>
        public Guid ItemId { get; set; }
    }
}
