/*
 * Keeps Russian task-history texts as constants. The FORMAT constants hold composite-format
 * placeholders for string.Format: {0} alone, or {0} and {1}.
 */
namespace GARTARO.Domain
{
    public static class TaskHistoryDescriptions
    {
        public const string TASK_CREATED = "Создана задача";
        public const string TASK_ASSIGNEE_FORMAT = "Назначен ответственный {0}";
        public const string TASK_ASSIGNEE_CHANGE_FORMAT = "Изменен ответственный с {0} на {1}";
    }
}
