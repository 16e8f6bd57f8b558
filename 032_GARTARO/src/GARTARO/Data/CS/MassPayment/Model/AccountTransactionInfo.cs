using System;

namespace GARTARO.Data.CS.MassPayment.Model
{
    /// <summary>
    /// Информация о транзакции по счету
    /// </summary>
    public class AccountTransactionInfo
    {
        /// <summary>
        /// Плательщик
        /// </summary>
        public string Payer { get; set; }

        /// <summary>
        /// Произведенная сумма
        /// </summary>
        public decimal Amount { get; set; }

        /// <summary>
        /// Id Счета
        /// </summary>
        public Guid AccountId { get; set; }

        /// <summary>
        /// Id счета должника если есть
        /// </summary>
        public Guid? DeptorAccountId { get; set; }

        /// <summary>
        /// Тип транзакции
        /// </summary>
        public int TransactionType { get; set; }

        /// <summary>
        /// Дата оплаты
        /// </summary>
        public DateTime DatePaid { get; set; }

        /// <summary>
        /// Id группы требоаний
        /// </summary>
        public Guid MergeId { get; set; }

        /// <summary>
        /// Подтверждено ли погашение
        /// </summary>
        public bool IsConfirmed { get; set; }

    }
}
