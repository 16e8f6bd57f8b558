using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Инфо домейн для знакомства с внешним делом
    /// </summary>    
    public class Appointment
    {
        /// <summary>
        /// код напоминания
        /// </summary>        
        public Guid ID { get; set; }
        /// <summary>
        /// автор записи напоминания
        /// </summary>
        public Guid AuthorID { get; set; }
        /// <summary>
        /// код внешнего дела
        /// </summary>
        public Guid DebtorID { get; set; }
        /// <summary>
        /// код дела
        /// </summary>
        public Guid? ManProcID { get; set; }
        /// <summary>
        /// дата напоминания
        /// </summary>        
        public DateTime AppointmentDate { get; set; }
        /// <summary>
        /// короткий текст, использующийся в качестве тэга
        /// </summary>
        public string ShortDescription { get; set; }
        /// <summary>
        /// текст описания напоминания
        /// </summary>
        public string Description { get; set; }
        /// <summary>
        /// Адрес ссылки на ЕФРСБ (не используется)
        /// </summary>
        public string LawText { get; set; }
        /// <summary>
        /// Заметка
        /// </summary>
        public string Notes { get; set; }
        /// <summary>
        /// Выполнено
        /// </summary>
        public bool Done { get; set; }
        /// <summary>
        /// 0 - напоминание, 1 - задача, 2-идея, 3-счет (AppointmentType)
        /// </summary>
        public int Type { get; set; }
        /// <summary>
        /// Код объекта
        /// </summary>
        public Guid RefID { get; set; }
        /// <summary>
        /// Должник
        /// </summary>
        public string Debtor { get; set; }
        /// <summary>
        /// These string and int fields have no defaults in the constructor, so strings may be null
        /// and ints start at zero.
        /// </summary>
        public string ProcedureType { set; get; }
        public int Priority { get; set; }
        public int Tag { get; set; }
        // Синхронизация с Google календарём
        public string GoogleEventId { set; get; }
        public bool SendToGoogleCalendar { get; set; }
        /// <summary>
        /// Nullable backing value lets the getter tell an end date that was never set from one that
        /// was set explicitly.
        /// </summary>
        private DateTime? _appointmentEndDate { get; set; }
        /// <summary>
        /// Дата окончания события
        /// </summary>
        public DateTime AppointmentEndDate 
        {
            get 
            {
                // With no explicit end, the event lasts one hour from AppointmentDate, e.g. a
                // 10:00 start ends at 11:00. The result follows later changes to AppointmentDate
                // until a value is assigned.
                if (!_appointmentEndDate.HasValue)
                    return AppointmentDate.AddHours(1);
                return _appointmentEndDate.Value;
            }
            set 
            {
                // Once assigned, the end date stays fixed and no longer follows AppointmentDate.
                // Nothing checks that it is after the start.
                _appointmentEndDate = value;
            }
        }
        // Необходимая дата обновления. обновляются только изменения в интернет..
        public DateTime UpdatedDate { get; set; }
        // Не прочитано исполнителем
        public bool IsUnread { get; set; }
        /// <summary>
        /// Not set by the constructor, so these strings stay null until assigned.
        /// </summary>
        public string Url { get; set; }
        public string Address { get; set; }
        public string  Casenumber { get; set; }
        public string HearingPlace { get; set; }

        // Дополнительные поля для задач (запросов): статус, исполнитель, журнал действий
        public int TaskStatus { get; set; }
        public Guid AssigneeId { get; set; }
        /// <summary>
        /// Holds serialized text, empty by default. TaskHistoryItem's JSON names match the shape
        /// this field would carry for a task's action log.
        /// </summary>
        public string Histories { get; set; }

        /// <summary>
        /// Defaults keep strings non-null and Guids empty, so a new instance can be saved or
        /// compared without null checks. ManProcID alone stays null, meaning no linked case.
        /// </summary>
        public Appointment ()
        {
            ID = System.Guid.Empty;
            AuthorID = System.Guid.Empty;
            DebtorID = System.Guid.Empty;
            ManProcID = null;
            // Both dates take local time at construction, so an unfilled record is dated to the
            // moment it was created.
            AppointmentDate = DateTime.Now;
            ShortDescription = string.Empty;
            Description = string.Empty;
            LawText = string.Empty;
            Notes = string.Empty;
            Done = false;
            Type = 0;
            RefID = System.Guid.Empty;
            Debtor = string.Empty;
            GoogleEventId = string.Empty;
            SendToGoogleCalendar = false;
            _appointmentEndDate = null;
            UpdatedDate = DateTime.Now;
            IsUnread = false;
            TaskStatus = 0;
            AssigneeId = System.Guid.Empty;
            Histories = string.Empty;
        }
    }
}
