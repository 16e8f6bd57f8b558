using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Класс, представляющий статус юридической услуги в заказе
    /// </summary>
    public class ActionStatus
    {
        /// <summary>
        /// Id of the case the service belongs to.
        /// </summary>
        public Guid ManProcID { get; set; }

        /// <summary>
        /// ID услуги в юридическом деле
        /// </summary>
        public Guid ActionID { get; set; }

        /// <summary>
        /// Статус выполнения юридической услуги
        /// </summary>
        public bool IsDone { get; set; }

        /// <summary>
        /// Дата планируемого выполнения юридической услуги
        /// </summary>
        public DateTime PlannedDate { get; set; }
    }
}
