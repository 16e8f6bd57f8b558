namespace Interop.Elrolor
{
    /// <summary>
    /// Статус выполнения действия ЕФИР
    /// </summary>
    public enum ElrolorActionStatus
    {
        /// <summary>
        /// Не выполнено
        /// </summary>
        NonExecuted = 0,
        /// <summary>
        /// Выполнена первичная проверка скрипта
        /// </summary>
        CheckScriptBeforeExecution = 1,
        /// <summary>
        /// Скрипт запущен на выполнение
        /// </summary>
        ProcessScriptExecution = 2,
        /// <summary>
        /// Выполнена проверка скрипта после выполнения процесс-скрипта
        /// </summary>
        CheckScriptExecutionAfterProcess = 3,
        /// <summary>
        /// Действие выполнено
        /// </summary>
        ActionExecuted = 4,
        /// <summary>
        /// Ошибка выполнения
        /// </summary>
        ActionError = 5
    } 
}
