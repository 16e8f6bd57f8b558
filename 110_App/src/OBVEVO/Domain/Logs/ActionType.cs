/*
 * Logged action kinds: None is zero, and the four members labelled with LogInfo follow implicitly
 * as one to four.
 */
using System.Runtime.CompilerServices;

namespace OBVEVO.Domain.Logs
{
    public enum ActionType
    {
        None = 0,

        [LogInfo("Создана запись")]
        CreateRecord,

        [LogInfo("Изменена запись")]
        EditRecord,

        [LogInfo("Удалена запись")]
        DeleteRecord,

        [LogInfo("Генерация документа")]
        GenerateDocument
    }
}
