namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Вкладка журнала. Фильтр.
    /// </summary>
    public class AllTasksFilterModel : BaseFilterModel
    {
        /// <summary>
        /// Фильтрация по видам задач.
        /// </summary>
        public TaskOperationType TaskNameFilter { get; set; }
    }
}
