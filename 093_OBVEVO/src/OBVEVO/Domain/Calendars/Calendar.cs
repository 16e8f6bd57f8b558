using System;

namespace OBVEVO.Domain.Calendars
{
    /// <summary>
    /// Данные календаря.
    /// </summary>
    public class Calendar
    {
        /// <summary>
        ///  Id в Амама.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Google Id календаря.
        /// </summary>
        public string GoogleId { get; set; }

        /// <summary>
        /// Внутреннее название календаря.
        /// </summary>
        public string Title { get; set; }
    }
}
