namespace GARTARO.Domain
{
    /// <summary>
    /// Статус выполнения задачи.
    /// </summary>
    public enum TaskStatus
    {
        /// <summary>
        /// Открыта.
        /// </summary>
        Opened,

        /// <summary>
        /// Выполнена.
        /// </summary>
        Done,

        /// <summary>
        /// Отменена.
        /// </summary>
        Ignored,

        // The backup reminder the program sets itself, before the user confirms it.
        NotConfirmed
    }
}
