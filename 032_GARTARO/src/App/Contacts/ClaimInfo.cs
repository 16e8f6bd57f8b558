using System;

namespace App.Contacts
{
    /// <summary>
    /// Модель предварительного требования кредитора в сущности идентификации платежей из банковской выписки
    /// </summary>
    internal class ClaimInfo
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public ClaimInfo()
        {
            
        }
        /// <summary>
        /// ID запланированного требования
        /// </summary>
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Обоснование
        /// </summary>
        public string Commitment { get; set; }

        /// <summary>
        /// Основание расхода
        /// </summary>
        public string ClaimReason { get; set; }

        /// <summary>
        /// Сумма
        /// </summary>
        public decimal Sum { get; set; }

        /// <summary>
        /// Запланированная дата оплаты
        /// </summary>
        public DateTime ClaimDate { get; set; }
        
        /// <summary>
        /// Id контрагента
        /// </summary>
        public Guid ContactId { get; set; }
        
        /// <summary>
        /// Наименование контрагента
        /// </summary>
        public string ContactName { get; set; }
    }
}
