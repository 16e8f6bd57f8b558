using Newtonsoft.Json;
using System;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// информация о требовании кредитора
    /// </summary>
    public class CreditorClaimInfo
    {
        /// <summary>
        /// идентификатор требования кредитора
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// идентификатор требования кредитора, которое заменяется (nullable)
        /// </summary>
        public Guid? ClaimRefId { get; set; }

        /// <summary>
        /// идентификатор группы требования кредиторов (nullable)
        /// </summary>
        public Guid? ClaimGroupId { get; set; }

        /// <summary>
        /// очередь
        /// </summary>
        public byte ClaimQueue { get; set; }

        /// <summary>
        /// часть
        /// </summary>
        public byte ClaimPart { get; set; }

        /// <summary>
        /// сумма
        /// </summary>
        public decimal ClaimSum { get; set; }

        /// <summary>
        /// дата опубликования (формируется не из этой таблицы)
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ClaimReceiptDate { get; set; }

        /// <summary>
        /// обеспечительные меры
        /// </summary>
        public string ClaimCommitment { get; set; }

        /// <summary>
        /// краткая аннотация 
        /// </summary>
        public string ClaimBasisOfOccurrence { get; set; }
    }
}
