using Newtonsoft.Json;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.BackgroundTasks
{
    /// <summary>
    /// Фоновая задача на обработку информации.
    /// </summary>
    public class BackgroundTasksInfo
    {
        /// <summary>
        /// Идентификатор задачи.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Идентификатор пользователя-инициатора.
        /// </summary>
        public Guid AuthorId { get; set; }

        /// <summary>
        /// Номер задачи для пользователя.
        /// </summary>
        public int TaskNumber { get; set; }

        /// <summary>
        /// Дата-время запуска.
        /// </summary>
        public DateTime? TaskDateStart { get; set; }

        /// <summary>
        /// Дата-время завершения задачи.
        /// </summary>
        public DateTime? TaskDateFinish { get; set; }

        /// <summary>
        /// Дата-время последнего обновления задачи.
        /// </summary>
        public DateTime? TaskDateLastUpdate { get; set; }

        /// <summary>
        /// Планируемое время выполнения задачи в секундах.
        /// </summary>
        public int TaskPlannedCompletionTime { get; set; }

        /// <summary>
        /// Текущий статус выполнения задачи.
        /// </summary>
        public TaskCurrentStatusType TaskCurrentStatus { get; set; }

        /// <summary>
        /// Тип задачи.
        /// </summary>
        public TaskOperationType TaskOperationType { get; set; }

        /// <summary>
        /// Json с параметрами задачи.
        /// </summary>
        public string TaskOperationJson { get; set; }

        /// <summary>
        /// Json с логом задачи.
        /// </summary>
        public string TaskDetailsLogJson
        {
            // The getter rebuilds the JSON from the live bag rather than returning the stored
            // string, so entries added through AddTaskDetail after loading are included, ordered
            // by MessageDate.
            get
            {
                try
                {
                    return JsonConvert.SerializeObject(GetTaskDetails());
                }
                catch
                {
                    //на случай ошибки сериализации, - например текст слишком длинный, сериализовать уже нельзя
                    return _TaskDetailsLogJson;
                }
            }
            // Setting this property replaces the whole in-memory log; any entries added earlier
            // through AddTaskDetail are lost.
            set
            {
                // The raw string is kept so the getter can fall back to it when serializing the
                // live log throws.
                _TaskDetailsLogJson = value;

                // Null or empty input yields an empty log rather than a null bag, so AddTaskDetail
                // and GetTaskDetails can always run.
                if (string.IsNullOrEmpty(value))
                {
                    TaskDetailsLog = new ConcurrentBag<BackgroundTaskDetailLog>();
                    return;
                }

                try
                {
                    // A JSON null literal deserializes to a null list, which the next line turns
                    // into an empty bag.
                    List<BackgroundTaskDetailLog> lst = JsonConvert.DeserializeObject<List<BackgroundTaskDetailLog>>(value);

                    TaskDetailsLog = lst == null ? new ConcurrentBag<BackgroundTaskDetailLog>() : new ConcurrentBag<BackgroundTaskDetailLog>(lst);
                }
                catch (JsonException)
                {
                    // Malformed JSON is swallowed and the log starts empty, while the raw text
                    // stays in _TaskDetailsLogJson.
                    TaskDetailsLog = new ConcurrentBag<BackgroundTaskDetailLog>();
                }
            }
        }
        string _TaskDetailsLogJson;

        /// <summary>
        /// Лог задачи. Обязательно нужен ConcurrentBag для безопасного использования из многопоточки.
        /// </summary>
        private ConcurrentBag<BackgroundTaskDetailLog> TaskDetailsLog { get; set; } = new ConcurrentBag<BackgroundTaskDetailLog>();

        /// <summary>
        /// Добавляет запись в лог задачи.
        /// </summary>
        /// <param name="messageText"></param>
        public void AddTaskDetail(string messageText)
        {
            // Null or empty messages are dropped, so the log never holds blank entries.
            if (string.IsNullOrEmpty(messageText))
            {
                return;
            }

            // The timestamp is local time, and it is the only ordering key, because ConcurrentBag
            // keeps no insertion order.
            TaskDetailsLog.Add(new BackgroundTaskDetailLog { MessageText = messageText, MessageDate = DateTime.Now });
        }

        /// <summary>
        /// Возвращает детали задачи списком.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<BackgroundTaskDetailLog> GetTaskDetails()
        {
            // Entries with equal MessageDate keep the bag's enumeration order, which is
            // unspecified. The result is a lazy query over a point-in-time snapshot of the bag.
            return TaskDetailsLog.OrderBy(detail => detail.MessageDate);
        }

        /// <summary>
        /// Преобразование результатов запроса в список сущностей.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static List<BackgroundTasksInfo> GetItems(IDataReader reader)
        {
            List<BackgroundTasksInfo> list = new List<BackgroundTasksInfo>();
            while (reader.Read())
            {
                // Each row is mapped by column name, so the column order of the query does not
                // matter.
                list.AddRange(new[] { ParseItem(reader) });
            }
            return list;
        }

        /// <summary>
        /// Преобразование строки из IDataReader в экземпляр сущности.
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static BackgroundTasksInfo ParseItem(IDataReader reader)
        {
            BackgroundTasksInfo item = new BackgroundTasksInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // DB nulls are skipped, so the property keeps its default: null for the nullable
                // dates, 0 for numbers and Guid.Empty for ids.
                if (reader.IsDBNull(i))
                {
                    continue;
                }

                // Column names are matched exactly and case-sensitively, and unknown columns are
                // ignored.
                switch (reader.GetName(i))
                {
                    case "id":
                        item.Id = reader.GetGuid(i);
                        break;
                    case "author_id":
                        item.AuthorId = reader.GetGuid(i);
                        break;
                    case "task_number":
                        item.TaskNumber = reader.GetInt32(i);
                        break;
                    case "task_date_start":
                        item.TaskDateStart = reader.GetDateTime(i);
                        break;
                    case "task_date_finish":
                        item.TaskDateFinish = reader.GetDateTime(i);
                        break;
                    case "task_date_last_update":
                        item.TaskDateLastUpdate = reader.GetDateTime(i);
                        break;
                    case "task_planned_completion_time":
                        item.TaskPlannedCompletionTime = reader.GetInt32(i);
                        break;
                    case "task_current_status":
                        // The column is read as a 16-bit integer. If the text does not parse,
                        // TryParse leaves the default enum value. A number with no named member
                        // still parses and is stored as is.
                        Enum.TryParse<TaskCurrentStatusType>(reader.GetInt16(i).ToString(), out TaskCurrentStatusType status);
                        item.TaskCurrentStatus = status;
                        break;
                    case "task_operation_type":
                        Enum.TryParse<TaskOperationType>(reader.GetInt16(i).ToString(), out TaskOperationType type);
                        item.TaskOperationType = type;
                        break;
                    case "task_operation_json":
                        item.TaskOperationJson = reader.GetString(i);
                        break;
                    case "task_details_log_json":
                        // Assigning through the property, not the field, also fills the in-memory
                        // log from the stored JSON.
                        item.TaskDetailsLogJson = reader.GetString(i);
                        break;
                }
            }

            return item;
        }
    }
}
