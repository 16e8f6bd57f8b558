using System;

namespace OBVEVO.Domain.Calendars
{
    /// <summary>
    /// Календарь
    /// </summary>
    public class Calendar
    {
        /// <summary>
        /// Id
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Id в гугл календаре
        /// </summary>
        public string GoogleId { get; set; }

        /// <summary>
        /// Название календаря
        /// </summary>
        public string Title { get; set; }
    }
}
