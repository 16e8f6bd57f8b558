/*
 * Lists transaction kinds with fixed numbers: Unknown at -1 and All at 0 sit below the concrete
 * kinds 1 to 5. Each member carries Russian display text in a DescriptionAttribute.
 */
using System.ComponentModel;

namespace GARTARO.Domain
{
    public enum AccountTransactionType
    {
        [Description("Неизвестный тип")]
        Unknown = -1,

        [Description("Все транзакции")]
        All = 0,

        [Description("Доходы")]
        Income = 1,

        [Description("Расходы")]
        Outcome = 2,

        [Description("Перенос денег между кошельками")]
        Transfer = 3,

        [Description("Обмен валюты")]
        CurrencyExchange = 4,

        [Description("Начальное сальдо")]
        Opening = 5,
    }
}
