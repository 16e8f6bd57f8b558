using System;

namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    /// <summary>
    /// One payment step against a claim, linked to the claim by ClaimId. OutcomeId is nullable, so
    /// a step need not reference an outcome transaction.
    /// </summary>
    public class DataCreditorClaimHistory
    {
        /// <summary>
        /// Identifies this history row itself. ClaimId is a separate field and is not unique across
        /// rows.
        /// </summary>
        public Guid HistId { get; set; }
        public Guid ClaimId { get; set; }
        /// <summary>
        /// Дата регистрации
        /// </summary>
        public DateTime DateIn { get; set; }
        /// <summary>
        /// Дата выплаты
        /// </summary>
        public DateTime DatePaid { get; set; }
        /// <summary>
        /// Коментарий
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// Сумма выплаты
        /// </summary>
        public decimal SumPaid { get; set; }
        /// <summary>
        /// Заметка
        /// </summary>
        public string Note { get; set; }
        /// <summary>
        /// Процент удержания
        /// </summary>
        public decimal Percent { get; set; }
        /// <summary>
        /// Остаток
        /// </summary>
        public decimal SumRest { get; set; }
        /// <summary>
        /// ID корневой
        /// </summary>
        public Guid RootId { get; set; }
        /// <summary>
        /// ID выплаты
        /// </summary>
        public Guid? OutcomeId { get; set; }
        /// <summary>
        /// Ссылка на следующий элемент цепочки
        /// </summary>
        public string LinkToNext { get; set; }
        /// <summary>
        /// Номер строки
        /// </summary>
        public int NumberLine { get; set; }
    }
}
