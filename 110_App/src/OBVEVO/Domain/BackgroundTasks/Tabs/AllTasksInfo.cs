using Newtonsoft.Json;
using OBVEVO.Domain.BackgroundTasks.Operation;
using System;
using System.Data;
using System.Linq;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Интересующая информация по всем заданиям
    /// </summary>
    public class AllTasksInfo
    {
        /// <summary>
        /// Id Задания
        /// </summary>
        [JsonProperty("id")]
        public Guid Id { get; set; }
        
        /// <summary>
        /// Тип выполняемой задачи
        /// </summary>
        [JsonProperty("taskOperationType")]
        public TaskOperationType TaskOperationType { get; set; }

        /// <summary>
        /// Текстовое отображение параметров
        /// для Типа задачи == Формирование отчётов АУ, ЮЛ
        /// - год отчётов
        /// - вариант выполнения задачи
        /// </summary>
        [JsonProperty("taskParamTextDisplay")]
        public string TaskParamTextDisplay { get; set; }

        /// <summary>
        /// Дата/время старта пакетной задачи
        /// </summary>
        [JsonProperty("taskDateStart")]
        public DateTime? TaskDateStart { get; set; }

        /// <summary>
        /// Дата/время финиша пакетной задачи
        /// </summary>
        [JsonProperty("taskDateFinish")]
        public DateTime? TaskDateFinish { get; set; }

        /// <summary>
        /// Планируемое время выполнения (в секундах)
        /// Н-р:
        /// задания по формированию отчётов АУ ~5сек на 1 АУ 
        /// </summary>
        [JsonProperty("taskPlannedCompletionTime")]
        public int TaskPlannedCompletionTime { get; set; }

        /// <summary>
        /// Расчётное время завершения
        /// (GenerationReportAU) =  taskPlannedCompletionTime  * notCompleteCount
        /// </summary>
        [JsonProperty("taskPlannedCompletion")]
        public DateTime? TaskPlannedCompletion 
        {
            // Worked out again on every read from TaskOperationJson and the current clock.
            get => GetTaskPlannedCompletion();
        }

        /// <summary>
        /// Текущий прогресс выполнения в процентах заданной задачи (0 - 100)
        /// </summary>
        [JsonProperty("progressPercent")]
        public int ProgressPercent
        {
            // Worked out again on every read; both report-generation types share one calculation.
            get => GetProgressPercent();
        }

        /// <summary>
        /// Текущий статус выполнения заданной задачи
        /// </summary>
        [JsonProperty("taskCurrentStatus")]
        public TaskCurrentStatusType TaskCurrentStatus { get; set; }

        /// <summary>
        /// Данные по выполняемой операции задания
        /// </summary>
        [JsonIgnore]
        public string TaskOperationJson { get; set; }



        /// <summary>
        /// Прогресс выполнения в процентах по заданному типу операции
        /// </summary>
        /// <returns></returns>
        private int GetProgressPercent()
        {
            // Progress is only tracked for report-generation tasks; every other type shows 0.
            switch (TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                case TaskOperationType.GenerationReportAUV2:
                    return GetProgressPercentGenerationReportAU();
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Текущий процент выполнения задачи 
        /// TaskOperationType = TaskOperationType.GenerationReportAU
        /// </summary>
        /// <returns></returns>
        private int GetProgressPercentGenerationReportAU()
        {
            try
            {
                if (string.IsNullOrEmpty(TaskOperationJson) || TaskOperationJson.Length == 0)
                {
                    return 0;
                }
                var genReportAU = JsonConvert.DeserializeObject<GenerationReportAU>(TaskOperationJson);
                // A null dictionary skips this check and throws on the next line; the catch then
                // turns that into 0.
                if (genReportAU?.ManagerProcedures?.Count == 0)
                {
                    return 0;
                }
                // The share of procedures whose status has left None, using whole-number division:
                // 3 of 7 done gives 42.
                return genReportAU.ManagerProcedures.Values.Count(x => x.GenerationReportStatus != GenerationReportStatusType.None) * 100 / genReportAU.ManagerProcedures.Count;
            }
            catch
            {
                // Bad JSON or a missing dictionary shows as 0 instead of failing the UI binding.
                return 0;
            }
        }

        /// <summary>
        /// Расчётное время завершения задачи
        /// - GenerationReportAU.PLANNED_COMPLETION_TIME * notCompled
        /// </summary>
        /// <returns></returns>
        private DateTime? GetTaskPlannedCompletion()
        {
            // Only report-generation tasks get an estimated finish; other types give null.
            switch (TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                case TaskOperationType.GenerationReportAUV2:
                    return GetTaskPlannedCompletionGenerationReportAU();
                default:
                    return default(DateTime?);
            }
        }

        private DateTime? GetTaskPlannedCompletionGenerationReportAU()
        {
            try
            {
                if (string.IsNullOrEmpty(TaskOperationJson) || TaskOperationJson.Length == 0)
                {
                    return default(DateTime?);
                }
                var genReportAU = JsonConvert.DeserializeObject<GenerationReportAU>(TaskOperationJson);
                if (genReportAU?.ManagerProcedures?.Count == 0)
                {
                    return default(DateTime?);
                }
                // Procedures still in None are what remains to do.
                var notComprlled = genReportAU.ManagerProcedures.Where(x => x.Value.GenerationReportStatus == GenerationReportStatusType.None)?.Count() ?? 0;
                // About 5 seconds per remaining procedure from now, so 12 left gives now plus 60
                // seconds.
                return DateTime.Now.AddSeconds(notComprlled * GenerationReportAU.PLANNED_COMPLETION_TIME);
            }
            catch
            {
                // Bad JSON or a missing dictionary gives no estimate.
                return default(DateTime?);
            }
        }


    }
}
