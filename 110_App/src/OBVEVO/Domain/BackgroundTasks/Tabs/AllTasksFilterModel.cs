namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Фильтрация заданий во вкладках 
    /// - Все задания
    /// - И-ты
    /// - А/у, юр. лица, банкроты, ... 
    /// </summary>
    public class AllTasksFilterModel : BaseFilterModel
    {
        /// <summary>
        /// Фильтр по наименованию задания
        /// </summary>
        public TaskOperationType TaskNameFilter { get; set; }       
    }
}
