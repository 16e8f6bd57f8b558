using System;

namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    /// <summary>
    /// A creditor claim within a registry, identified by ClaimId and grouped under RootId.
    /// TransactionId and Author are nullable, so a claim can exist without a linked transaction.
    /// The other Guids default to Guid.Empty when unset.
    /// </summary>
    public class DataCreditorClaim
    {
        /// <summary>
        /// Ties the claim to a DataCreditorRegistry entry with the same RegistryId value.
        /// </summary>
        public Guid RegistryId { get; set; }
        /// <summary>
        /// ID заявки
        /// </summary>
        public Guid ClaimId { get; set; }
        /// <summary>
        /// Дата заявки
        /// </summary>
        public DateTime ClaimDate { get; set; }
        /// <summary>
        /// Сумма заявки
        /// </summary>
        public decimal ClaimSum { get; set; }
        /// <summary>
        /// Дата регистрации
        /// </summary>
        public DateTime DateIn { get; set; }
        /// <summary>
        /// Включить
        /// </summary>
        public bool Include { get; set; }
        /// <summary>
        /// ID корневой
        /// </summary>
        public Guid RootId { get; set; }
        /// <summary>
        /// Обязательства
        /// </summary>
        public string Commitment { get; set; }
        /// <summary>
        /// Требование
        /// </summary>
        public string Claim { get; set; }
        /// <summary>
        /// Номер строки
        /// </summary>
        public long NumberLine { get; set; }
        /// <summary>
        /// Дата/время добавления (создания)
        /// </summary>
        public DateTime DatetimeAdded { get; set; }
        /// <summary>
        /// ID трансакции
        /// </summary>
        public Guid? TransactionId { get; set; }
        /// <summary>
        /// Автор
        /// </summary>
        public Guid? Author { get; set; }
    }
}
