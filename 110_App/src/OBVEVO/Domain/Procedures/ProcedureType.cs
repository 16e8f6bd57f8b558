/*
 * Procedure kinds with explicit values: Неизвестно is zero and the rest run from five to eleven,
 * so one to four name no member.
 */
namespace OBVEVO.Domain.Procedures
{
    public enum ProcedureType
    {
        Неизвестно = 0,
        Наблюдение = 5,
        Конкурсное_Производство = 6,
        Внешнее_Управление = 7,
        Отсутствующий_Должник = 8,
        Реструктуризация_Долгов = 9,
        Реализация_Имущества = 10,
        Умерший_должник = 11
    }
}
