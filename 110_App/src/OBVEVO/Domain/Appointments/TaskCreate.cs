using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Appointments
{
    /// <summary>
    /// Параметры для создания задачи
    /// </summary>
    public class TaskCreate
    {
        /// <summary>
        /// Версия для поля ClientVersion задач
        /// </summary>
        [JsonProperty("version")]
        public string Version { get; set; }

        /// <summary>
        /// Тема задачи
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }

        /// <summary>
        /// Описание задачи
        /// </summary>
        [JsonProperty("description")]
        public string Description { get; set; }

        /// <summary>
        /// Идентификатор регистрации управляющего
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid? ManProcId { get; set; }

        /// <summary>
        /// Идентификатор автора
        /// </summary>
        [JsonProperty("authorId")]
        public Guid? AuthorId { get; set; }

        /// <summary>
        /// Идентификатор исполнителя
        /// </summary>
        [JsonProperty("assigneeId")]
        public Guid? AssigneeId { get; set; }

        /// <summary>
        /// Адрес выезда для проведения встречи
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }

        /// <summary>
        /// Флаг добавления события в календарь Гугл
        /// </summary>
        [JsonProperty("sendToGoogleCalendar")]
        public bool SendToGoogleCalendar { get; set; }

        /// <summary>
        /// Статус задачи
        /// </summary>
        [JsonProperty("taskStatus")]
        public int TaskStatus { get; set; }

        /// <summary>
        /// Дата встречи
        /// </summary>
        [JsonProperty("appointmentDate")]
        public DateTime? BeginDate { get; set; }

        /// <summary>
        /// Дата окончания встречи
        /// </summary>
        [JsonProperty("appointmentEndDate")]
        public DateTime? EndDate { get; set; }

        /// <summary>
        /// Strings start empty and ids and dates null, so an unset value serializes as "" or null
        /// and never as a default Guid.
        /// </summary>
        public TaskCreate()
        {
            Version = string.Empty;
            Title = string.Empty;
            Description = string.Empty;
            ManProcId = null;
            AuthorId = null;
            AssigneeId = null;
            Address = string.Empty;
            SendToGoogleCalendar = false;
            // 0 is the status sent when no status is chosen.
            TaskStatus = 0;
            BeginDate = null;
            EndDate = null;
        }
    }
}
