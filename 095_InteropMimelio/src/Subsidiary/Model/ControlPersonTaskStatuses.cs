namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Статус задачи получения контактов (ФЛ) КО
    /// </summary>
    public enum ControlPersonTaskStatuses
    {
        /// <summary>
        /// Ожидание
        /// </summary>
        Waiting = 1,

        /// <summary>
        /// Обработка
        /// </summary>
        InProcess = 2,

        /// <summary>
        /// После обработки
        /// </summary>
        AfterProcess = 3,

        /// <summary>
        /// Отменена
        /// </summary>
        Cancelled = 4,

        /// <summary>
        /// Ошибка
        /// </summary>
        Error = 5,

        /// <summary>
        /// Указанная задача не была найдена.
        /// </summary>
        NotFound = 6,
        /// <summary>
        /// Обработано автоматически (каталог)
        /// </summary>
        AutomaticallyProcessed = 7
    }
}
