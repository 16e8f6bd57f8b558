/*
 * Lists the roles an arbitration manager can hold, each carrying a Russian display name through
 * EnumName. Odd values are the main roles and the next even value is the acting counterpart; for
 * example, 3 is the external manager and 4 the acting external manager.
 */
namespace App.Calendar2
{
    public enum ManagerRole : int
    {
        /// <summary>
        /// None has no EnumName and, being zero, is the value of an unset field.
        /// </summary>
        None = 0,
        [EnumName("Административный управляющий")]
        AdministrativeManager = 1,
        [EnumName("Исполняющий обязанности административного управляющего")]
        ActingAdministrativeManager = 2,
        [EnumName("Внешний управляющий")]
        ExternalManager = 3,
        [EnumName("Исполняющий обязанности внешнего управляющего")]
        ActingExternalManager = 4,
        [EnumName("Временный управляющий")]
        TemporaryManager = 5,
        [EnumName("Исполняющий обязанности временного управляющего")]
        ActingTemporaryManager = 6,
        [EnumName("Конкурсный управляющий")]
        BankruptcyTrustee = 7,
        [EnumName("Исполняющий обязанности конкурсного управляющего")]
        ActingBankruptcyTrustee = 8,
        [EnumName("Финансовый управляющий")]
        FinancialManager = 9,
        [EnumName("Исполняющий обязанности финансового управляющего")]
        ActingFinancialManager = 10,
    }
}
