namespace Interop.Elrolor
{
    /// <summary>
    /// Типы скриптов в действии ЕФИР
    /// </summary>
    public enum ScriptTypes
    {
        /// <summary>
        /// Скрипт действия
        /// </summary>
        ProcessScript,
        /// <summary>
        /// Скрипт проверки действия
        /// </summary>
        CheckScript,
        /// <summary>
        /// Пустой тип
        /// </summary>
        EmptyType
    }
}
