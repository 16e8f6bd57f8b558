using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Appointments
{
    /// <summary>
    /// Создание нового поручения
    /// </summary>
    public class TaskCreate
    {
        /// <summary>
        /// Версия API
        /// </summary>
        [JsonProperty("version")]
        public string Version { get; set; }

        /// <summary>
        /// Заголовок поручения
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }

        /// <summary>
        /// Описание поручения
        /// </summary>
        [JsonProperty("description")]
        public string Description { get; set; }

        /// <summary>
        /// ManProcId мероприятия
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid? ManProcId { get; set; }

        /// <summary>
        /// id автора поручения
        /// </summary>
        [JsonProperty("authorId")]
        public Guid? AuthorId { get; set; }

        /// <summary>
        /// Id исполнителя поручения
        /// </summary>
        [JsonProperty("assigneeId")]
        public Guid? AssigneeId { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }

        /// <summary>
        /// Признак необходимости отправки поручения в googleCalendar
        /// </summary>
        [JsonProperty("sendToGoogleCalendar")]
        public bool SendToGoogleCalendar { get; set; }

        /// <summary>
        /// Статус поручения
        /// </summary>
        [JsonProperty("taskStatus")]
        public int TaskStatus { get; set; }

        /// <summary>
        /// Дата начала
        /// </summary>
        [JsonProperty("appointmentDate")]
        public DateTime? BeginDate { get; set; }

        /// <summary>
        /// Дата окончания
        /// </summary>
        [JsonProperty("appointmentEndDate")]
        public DateTime? EndDate { get; set; }

        /// <summary>
        /// Every text field starts empty rather than null, so a task serialized before being filled
        /// sends "" for version, title, description and address. The ids and both dates stay null
        /// until set.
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
            // Zero is the status a new task carries unless the caller sets another. No named
            // statuses are defined here.
            TaskStatus = 0;
            // Both dates are nullable: a task may be created with no start or end date. The JSON
            // names differ from the property names ("appointmentDate", "appointmentEndDate").
            BeginDate = null;
            EndDate = null;
        }
    }
}
