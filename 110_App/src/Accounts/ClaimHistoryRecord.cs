using System;

namespace Accounts
{
    /// <summary>
    /// Фасад попыток взыскания
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class ClaimHistoryRecord
    {
        /// <summary>
        /// Уникальный идентификатор попытки
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "hist_id", IsRequired = true)]
        public System.Guid HistoryId { get; set; }

        /// <summary>
        /// Идентификатор исковой работы
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "claim_id", IsRequired = true)]
        public System.Guid ClaimId { get; set; }

        /// <summary>
        /// Номер строки
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "number_line")]
        public long? LineNumber { get; set; }

        /// <summary>
        /// Дата попытки взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "date_in")]
        public DateTime? DateIn { get; set; }

        /// <summary>
        /// Дата поступления оплаты задолженности в рамках текущего выполнения работы
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "date_paid")]
        public DateTime? DatePaid { get; set; }

        /// <summary>
        /// Комментарий к выполнению
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "comment")]
        public string Comment { get; set; }

        /// <summary>
        /// Сумма погашения задолженности в рамках текущего выполнения 
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "sum_paid")]
        public decimal? SumPaid { get; set; }

        /// <summary>
        /// Примечание о взыскании
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "note")]
        public string Note { get; set; }

        /// <summary>
        /// Процент погашения 
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "percent")]
        public decimal? Percent { get; set; }

        /// <summary>
        /// Остаток долга
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "sum_rest")]
        public decimal? SumRest { get; set; }

        /// <summary>
        /// Ссылка на результат последующей попытки взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "link_to_next")]
        public string LinkToNext { get; set; }

        /// <summary>
        /// Идентификатор первой попытки взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "root_id")]
        public System.Guid RootId { get; set; }

        /// <summary>
        /// Идентификатор последующей попытки взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "next_id")]
        public System.Guid? NextId { get; set; }

        /// <summary>
        /// Идентификатор предыдущей попытки взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "prev_id")]
        public System.Guid? PreviousId { get; set; }

        /// <summary>
        /// Идентификатор результата взыскания
        /// </summary>
        [System.Runtime.Serialization.DataMember(Name = "outcome_id")]
        public System.Guid? OutcomeId { get; set; }
    }
}
