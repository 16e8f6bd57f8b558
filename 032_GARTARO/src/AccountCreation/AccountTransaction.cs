using System;

namespace AccountCreation
{
    /// <summary>
    /// Зарегистрированный расход в процедуре для сущности идентификации платежей из банковской выписки
    /// </summary>
    internal class AccountTransaction
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public AccountTransaction()
        {
            
        }
        /// <summary>
        /// Id расхода
        /// </summary>
        public Guid AccountTransactionId { get; set; }

        /// <summary>
        /// Вид расхода, указываются категории 5 и 1 уровня из «Типовая классификация договоров», привязанные к видам предв. требований (доход от продажи имущества не учитывается)
        /// </summary>
        public string Category { get; set; }

        /// <summary>
        /// Цель расхода, указываются категории 5 и 1 уровня из «Типовая классификация договоров», привязанные к видам предв. требований (для выбранного вида пп), (доход от продажи имущества не учитывается)
        /// <para>Если для Вида не указаны цели, то в поле указывается значение "Отсутствует"</para>
        /// <para>Если для всех Видов значение "Отсутствует", то итоговое значение приравнивается к "Текущие расходы"</para>
        /// </summary>
        public string SubCategory { get; set; }
        
        /// <summary>
        /// Если расход является погашением предв. требования, то тут содержится Id предв. требования
        /// </summary>
        public Guid? CurClaimId { get; set; } = null;

        /// <summary>
        /// Контрагент расхода
        /// </summary>
        public string Payer { get; set; }

        /// <summary>
        /// ИНН контрагента расхода
        /// </summary>
        public string PayerINN { get; set; }

        /// <summary>
        /// Назначение операции
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// Признак расхода на процедуру
        /// Возможные значения: «Да», «Нет».
        /// </summary>
        public bool IsOutcomeOnProcedure { get; set; }

        /// <summary>
        /// Дата платежа
        /// </summary>
        public DateTime PaymentDate { get; set; }

        /// <summary>
        /// Сумма
        /// </summary>
        public decimal Sum { get; set; }

        /// <summary>
        /// Дата документа расхода
        /// </summary>
        public DateTime DocDate { get; set; }
    }
}
