namespace GARTARO.Domain
{
    /// <summary>
    /// Описание исторических записей, генерируемых при изменениях в задачах.
    /// </summary>
    public static class TaskHistoryDescriptions
    {
        /// <summary>
        /// Задача создана.
        /// </summary>
        public const string TASK_CREATED = "Создана задача";

        /// <summary>
        /// Формат описания с назначенем исполнителя (серверный).
        /// </summary>
        public const string TASK_ASSIGNEE_FORMAT = "Назначен ответственный {0}";

        /// <summary>
        /// Формат описания с назначенем нового исполнителя (серверный).
        /// </summary>
        public const string TASK_ASSIGNEE_CHANGE_FORMAT = "Изменен ответственный с {0} на {1}";
    }
}
