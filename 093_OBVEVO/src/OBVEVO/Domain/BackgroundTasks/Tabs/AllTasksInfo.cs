using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks.Operation;
using System;
using System.Linq;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Модель данный для вкладки Все задания.
    /// </summary>
    public class AllTasksInfo
    {
        /// <summary>
        /// Идентификатор задачи.
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Тип задачи.
        /// </summary>
        [JsonProperty("taskOperationType")]
        public TaskOperationType TaskOperationType { get; set; }

        /// <summary>
        /// Параметр задачи для отображения.
        /// </summary>
        [JsonProperty("taskParamTextDisplay")]
        public string TaskParamTextDisplay { get; set; }

        /// <summary>
        /// Дата и время постановки задачи в исполнение.
        /// </summary>
        [JsonProperty("taskDateStart")]
        public DateTime? TaskDateStart { get; set; }

        /// <summary>
        /// Дата и время завершения выполнения задачи.
        /// </summary>
        [JsonProperty("taskDateFinish")]
        public DateTime? TaskDateFinish { get; set; }

        /// <summary>
        /// Приблизительное время выполнения в секундах.
        /// </summary>
        [JsonProperty("taskPlannedCompletionTime")]
        public int TaskPlannedCompletionTime { get; set; }

        /// <summary>
        /// Дата и время завершения выполнения задачи.
        /// </summary>
        [JsonProperty("taskPlannedCompletion")]
        public DateTime? TaskPlannedCompletion => GetTaskPlannedCompletion();

        /// <summary>
        /// Процент выполнения задачи.
        /// </summary>
        [JsonProperty("progressPercent")]
        public int ProgressPercent => GetProgressPercent();

        /// <summary>
        /// Текущий статус задачи.
        /// </summary>
        [JsonProperty("taskCurrentStatus")]
        public TaskCurrentStatusType TaskCurrentStatus { get; set; }

        /// <summary>
        /// Параметры задачи.
        /// </summary>
        [JsonIgnore]
        public string TaskOperationJson { get; set; }

        /// <summary>
        /// Получает процент выполнения задачи.
        /// </summary>
        /// <returns></returns>
        private int GetProgressPercent()
        {
            // Only the two report-generation types have measurable progress; every other type
            // reports 0.
            switch (TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                case TaskOperationType.GenerationReportAUV2:
                    return GetProgressPercentReportOps();
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Получает процент.
        /// </summary>
        /// <returns></returns>
        private int GetProgressPercentReportOps()
        {
            try
            {
                if (string.IsNullOrEmpty(TaskOperationJson) || TaskOperationJson.Length == 0)
                {
                    return 0;
                }

                // Both report types are read with the GenerationReportAU shape, so an _OP task's
                // JSON must fit it too.
                GenerationReportAU opsJsonFile = JsonConvert.DeserializeObject<GenerationReportAU>(TaskOperationJson);

                // When the JSON or its dictionary is null, the comparison is false and the next
                // line throws; the catch then turns that into 0.
                if (opsJsonFile?.ManagerProcedures?.Count == 0)
                {
                    return 0;
                }

                // The percentage is integer and rounds down. For example, 3 of 7 procedures past
                // None gives 3*100/7 = 42.
                return opsJsonFile.ManagerProcedures.Values
                     .Count(procedure => procedure.GenerationReportStatus != GenerationReportStatusType.None) * 100 / opsJsonFile.ManagerProcedures.Count; // Процесс выполнен   
            }
            catch
            {
                // Any parse or data failure shows as 0% rather than failing the whole task list.
                return 0;
            }
        }

        /// <summary>
        /// Получает планированное выполнение работ.
        /// </summary>
        /// <returns></returns>
        private DateTime? GetTaskPlannedCompletion()
        {
            switch (TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                case TaskOperationType.GenerationReportAUV2:
                    return GetTaskPlannedCompletionReportsOps();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Получает планированное выполнение работ.
        /// </summary>
        /// <returns></returns>
        private DateTime? GetTaskPlannedCompletionReportsOps()
        {
            try
            {
                if (string.IsNullOrEmpty(TaskOperationJson) || TaskOperationJson.Length == 0)
                {
                    return null;
                }

                GenerationReportAU opsJsonFile = JsonConvert.DeserializeObject<GenerationReportAU>(TaskOperationJson);

                if (opsJsonFile?.ManagerProcedures?.Count == 0)
                {
                    return null;
                }

                // Each procedure still at None adds PLANNED_COMPLETION_TIME seconds. For example,
                // 4 pending at 5 seconds each gives 20 seconds from now.
                int countLeft = opsJsonFile.ManagerProcedures.Where(procedure => procedure.Value.GenerationReportStatus == GenerationReportStatusType.None)
                  .Count() * GenerationReportAU.PLANNED_COMPLETION_TIME; // Процесс выполняется или еще не выполнен

                // The result depends on the current time, so it changes on every read or
                // serialization, and it is the current time itself once nothing is pending.
                return DateTime.Now.AddSeconds(countLeft);
            }
            catch
            {
                return null;
            }
        }
    }
}
