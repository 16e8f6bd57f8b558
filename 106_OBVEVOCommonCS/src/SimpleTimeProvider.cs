using System;

namespace OBVEVO.Common.CS
{
    /// <summary>
    /// Простейший провайдер времени, возвращает системное время.
    /// </summary>
    public class SimpleTimeProvider : ITimeProvider
    {
        #region ITimeProvider Members

        /// <summary>
        /// Returns local wall-clock time, so consecutive readings can jump when the system clock or
        /// daylight saving changes.
        /// </summary>
        public DateTime Now { get { return DateTime.Now; } }
        #endregion
    }
}
