using System;

namespace OBVEVO.Domain.ControlPerson
{
    /// <summary>
    /// "Ведомость дополнительных сведений к КДЛ"
    /// Информация о сменах видов контроля арбитражного управляющего 
    /// </summary>
    public class ControlPersonChangeLogInfo
    {
        /// <summary>
        /// Именительный падеж
        /// </summary>
        public string ControlTypeName { get; set; }

        /// <summary>
        /// Творительный падеж
        /// </summary>
        public string ControlTypeNameTP { get; set; }

        /// <summary>
        /// Фактическое время начала мероприятий по контролю
        /// </summary>
        public DateTime StartControlDate { get; set; }

        /// <summary>
        /// Фактическое время окончания мероприятий по контролю
        /// </summary>
        public DateTime? FinishControlDate { get; set; }
    }
}
