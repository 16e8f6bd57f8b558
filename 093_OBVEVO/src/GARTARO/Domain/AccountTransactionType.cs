using System.ComponentModel;

namespace GARTARO.Domain
{
    /// <summary>
    /// Тип транзакции
    /// </summary>
    public enum AccountTransactionType
    {
        /// <summary>
        /// Неизвестный тип
        /// </summary>
        [Description("Неизвестный тип")]
        Unknown = -1,

        /// <summary>
        /// Все транзакции
        /// </summary>
        [Description("Все транзакции")]
        All = 0,

        /// <summary>
        /// Доходы
        /// </summary>
        [Description("Доходы")]
        Income = 1,

        /// <summary>
        /// Расходы
        /// </summary>
        [Description("Расходы")]
        Outcome = 2,

        /// <summary>
        /// Перенос денег между кошельками
        /// </summary>
        [Description("Перенос денег между кошельками")]
        Transfer = 3,

        /// <summary>
        /// Обмен валюты
        /// </summary>
        [Description("Обмен валюты")]
        CurrencyExchange = 4,

        /// <summary>
        /// Начальное сальдо
        /// </summary>
        [Description("Начальное сальдо")]
        Opening = 5
    }
}
