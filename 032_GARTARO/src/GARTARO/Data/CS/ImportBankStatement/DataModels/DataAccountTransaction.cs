using System;
using System.ComponentModel;

namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    /// <summary>
    /// One bank statement line tied to an account. DebtorAccountId, Author and CurClaimId are
    /// nullable and may be absent. The four DateTime fields are not nullable and default to
    /// DateTime.MinValue when unset. Amount is a decimal, so sums keep exact kopeck values without
    /// binary rounding.
    /// </summary>
    public class DataAccountTransaction
    {
        /// <summary>
        /// ID счёта
        /// </summary>
        public Guid AccountId { get; set; }
        /// <summary>
        /// ID трансакции
        /// </summary>
        public Guid TransactionId { get; set; }
        /// <summary>
        /// ID счёта плательщика
        /// </summary>
        public Guid? DebtorAccountId { get; set; }
        /// <summary>
        /// Сумма
        /// </summary>
        public decimal Amount { get; set; }
        /// <summary>
        /// Категория
        /// </summary>
        public string Category { get; set; }
        /// <summary>
        /// Подкатегория
        /// </summary>
        public string SubCategory { get; set; }
        /// <summary>
        /// Тип трансакции
        /// </summary>
        public DataAccountTransactionType TransactionType { get; set; }
        /// <summary>
        /// Дата трансакции
        /// </summary>
        public DateTime TransactionDate { get; set; }
        /// <summary>
        /// Дата создания
        /// </summary>
        public DateTime DateCreated { get; set; }
        /// <summary>
        /// Дата платежа
        /// </summary>
        public DateTime PaymentDate { get; set; }
        /// <summary>
        /// Дата док-та
        /// </summary>
        public DateTime DocDate { get; set; }
        /// <summary>
        /// Назначение платежа
        /// </summary>
        public string PaymentBasing { get; set; }
        /// <summary>
        /// Расход подтвержден
        /// </summary>
        public bool OutcomeIsConfirmed { get; set; }
        /// <summary>
        /// Приход подтвержден
        /// </summary>
        public bool IncomeIsConfirmed { get; set; }
        /// <summary>
        /// Автор
        /// </summary>
        public Guid? Author { get; set; }
        /// <summary>
        /// ID Текущей заявки
        /// </summary>
        public Guid? CurClaimId { get; set; }
        /// <summary>
        /// Номер
        /// </summary>
        public string Docnum { get; set; }
        /// <summary>
        /// Тип
        /// </summary>
        public string Doctype { get; set; }
        /// <summary>
        /// Расход по делу
        /// </summary>
        public bool IsOutcomeOnProcedure { get; set; }
        /// <summary>
        /// Плательщик
        /// </summary>
        public string Payer { get; set; }
        /// <summary>
        /// Доп. информация
        /// </summary>
        public string Notes { get; set; }
        /// <summary>
        /// ИНН плательщика
        /// </summary>
        public string PayerInn { get; set; }

        /// <summary>
        /// Copies every property into a new instance, so the copy can be edited without changing
        /// the original. Value-type fields such as the Guids, dates, decimal and bools become
        /// independent. String fields share the same instances, which does not matter because
        /// strings are immutable. Any property added to this class must also be added here, or the
        /// copy will silently get the default value (null, zero, Guid.Empty or DateTime.MinValue).
        /// </summary>
        public DataAccountTransaction Clone()
        {
            // No ID is regenerated, so the clone keeps the same TransactionId and AccountId as the
            // source. Code that treats TransactionId as unique must not store both the original
            // and the clone as separate records.
            return new DataAccountTransaction
            {
                AccountId= AccountId,
                TransactionId= TransactionId,
                DebtorAccountId= DebtorAccountId,
                Amount= Amount,
                Category= Category,
                SubCategory= SubCategory,
                TransactionType= TransactionType,
                TransactionDate= TransactionDate,
                DateCreated= DateCreated,
                PaymentDate= PaymentDate,
                DocDate= DocDate,
                PaymentBasing= PaymentBasing,
                OutcomeIsConfirmed= OutcomeIsConfirmed,
                IncomeIsConfirmed= IncomeIsConfirmed,
                Author= Author,
                CurClaimId= CurClaimId,
                Docnum= Docnum,
                Doctype= Doctype,
                IsOutcomeOnProcedure= IsOutcomeOnProcedure,
                Payer= Payer,
                Notes= Notes,
                PayerInn=PayerInn
            };
        }
    }
}
