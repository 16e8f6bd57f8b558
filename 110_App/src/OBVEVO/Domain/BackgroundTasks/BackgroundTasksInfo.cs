/*
 * Holds one background task row together with its detail log. ParseItem maps a data reader row
 * onto the properties by column name. The stored log JSON goes through the TaskDetailsLogJson
 * setter into a concurrent bag. AddTaskDetail appends timestamped messages to that bag, and the
 * getter serialises the bag back, sorted by date, so it can be saved.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace OBVEVO.Domain.BackgroundTasks
{
    public class BackgroundTasksInfo
    {
        /// <summary>
        /// Last raw string passed to the TaskDetailsLogJson setter, returned by the getter only
        /// when serialising the bag fails; null until the setter runs.
        /// </summary>
        private string _origTaskDetailsLogJson;
        /// <summary>
        /// Идентификатор задания
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Идентификатор автора задания
        /// </summary>
        public Guid AuthorId { get; set; }

        /// <summary>
        /// Порядковый номер задания в момент выполнения
        /// </summary>
        public int TaskNumber { get; set; }

        /// <summary>
        /// Дата старта выполнения
        /// </summary>
        public DateTime? TaskDateStart { get; set; }

        /// <summary>
        /// Дата окончания выполнения
        /// </summary>
        public DateTime? TaskDateFinish { get; set; }

        /// <summary>
        /// Дата последнего обновления
        /// </summary>
        public DateTime? TaskDateLastUpdate { get; set; }

        /// <summary>
        /// Планируемое время выполнения
        /// </summary>
        public int TaskPlannedCompletionTime { get; set; }

        /// <summary>
        /// Статус выполнения
        /// </summary>
        public TaskCurrentStatusType TaskCurrentStatus { get; set; }

        /// <summary>
        /// Тип выполняемой операции
        /// </summary>
        public TaskOperationType TaskOperationType { get; set; }

        /// <summary>
        /// json строка с данными о выполняемой операции
        /// </summary>
        public string TaskOperationJson { get; set; }

        /// <summary>
        /// Лог - c подробной информацией о выполнении
        /// </summary>
        private ConcurrentBag<BackgroundTaskDetailLog> TaskDetailsLog { get; set; } = new ConcurrentBag<BackgroundTaskDetailLog>();

        /// <summary>
        /// Reading and writing are not symmetric: if the setter is given invalid JSON it empties
        /// the bag, and the getter then yields an empty array rather than the original text.
        /// </summary>
        public string TaskDetailsLogJson
        {
            get
            {
                try
                {
                    return JsonConvert.SerializeObject(GetTaskDetails());
                }
                catch
                {
                    return _origTaskDetailsLogJson;
                }
            }
            set
            {
                _origTaskDetailsLogJson = value;
                // Null or empty input yields an empty log and never a null bag, so AddTaskDetail
                // always has somewhere to add.
                if (String.IsNullOrEmpty(value))
                {
                    TaskDetailsLog = new ConcurrentBag<BackgroundTaskDetailLog>();
                    return;
                }
                try
                {
                    List<BackgroundTaskDetailLog> newlog = JsonConvert.DeserializeObject<List<BackgroundTaskDetailLog>>(value);
                    // Deserialising the literal null gives a null list, which is also turned into
                    // an empty bag.
                    TaskDetailsLog = newlog is null
                        ? new ConcurrentBag<BackgroundTaskDetailLog>()
                        : new ConcurrentBag<BackgroundTaskDetailLog>(newlog);
                }
                catch (JsonException)
                {
                    // Only JSON errors are swallowed here, and the raw text stays in
                    // _origTaskDetailsLogJson.
                    TaskDetailsLog = new ConcurrentBag<BackgroundTaskDetailLog>();
                }
            }

        }

        public void AddTaskDetail(string messageText)
        {
            // Null or empty messages are dropped silently.
            if (String.IsNullOrEmpty(messageText))
            {
                return;
            }
            // ConcurrentBag lets several threads add entries at once; the time is local, taken
            // from DateTime.Now.
            TaskDetailsLog.Add(new BackgroundTaskDetailLog()
            {
                MessageText = messageText,
                MessageDate = DateTime.Now
            });
        }

        public IEnumerable<BackgroundTaskDetailLog> GetTaskDetails()
        {
            // The bag keeps no insertion order, so sorting by MessageDate is what makes the log
            // chronological; entries with the same time come out in no fixed order.
            return TaskDetailsLog.OrderBy(x => x.MessageDate);
        }

        /// <summary>
        /// Consumes every remaining row of the reader, one item per row; closing the reader is left
        /// to the caller.
        /// </summary>
        public static List<BackgroundTasksInfo> GetItems(IDataReader reader)
        {
            var items = new List<BackgroundTasksInfo>();
            while (reader.Read())
            {
                items.Add(ParseItem(reader));
            }
            return items;
        }

        public static BackgroundTasksInfo ParseItem(IDataReader reader)
        {
            var info = new BackgroundTasksInfo();
            // Columns are matched by name, so their order in the query does not matter and unknown
            // columns are ignored.
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // NULL columns are skipped, which leaves the defaults in place: Guid.Empty for
                // ids, 0 for numbers, null for dates and strings, and an empty log.
                if (reader.IsDBNull(i)) { continue; }

                string colName = reader.GetName(i);
                switch (colName)
                {
                    case "id":
                        info.Id = reader.GetGuid(i);
                        break;
                    case "author_id":
                        info.AuthorId = reader.GetGuid(i);
                        break;
                    case "task_number":
                        info.TaskNumber = reader.GetInt32(i);
                        break;
                    case "task_date_start":
                        info.TaskDateStart = reader.GetDateTime(i);
                        break;
                    case "task_date_finish":
                        info.TaskDateFinish = reader.GetDateTime(i);
                        break;
                    case "task_date_last_update":
                        info.TaskDateLastUpdate = reader.GetDateTime(i);
                        break;
                    case "task_planned_completion_time":
                        info.TaskPlannedCompletionTime = reader.GetInt32(i);
                        break;
                    case "task_current_status":
                        // The status is read as a 16-bit integer and converted through its string
                        // form. Enum.TryParse accepts any numeric string, so a number with no
                        // named member is still stored, and default is used only when parsing
                        // fails.
                        var tCS = reader.GetInt16(i);
                        info.TaskCurrentStatus = Enum.TryParse(tCS.ToString(), out TaskCurrentStatusType resTaskCurrentStatus) ? resTaskCurrentStatus : default;
                        break;
                    case "task_operation_type":
                        var tOT = reader.GetInt16(i);
                        info.TaskOperationType = Enum.TryParse(tOT.ToString(), out TaskOperationType resOperationType) ? resOperationType : default;
                        break;
                    case "task_operation_json":
                        info.TaskOperationJson = reader.GetString(i);
                        break;
                    case "task_details_log_json":
                        // Assigned through the property setter, so the stored JSON is parsed into
                        // the log bag.
                        info.TaskDetailsLogJson = reader.GetString(i);
                        break;
                }
            }
            return info;
        }
    }
}
