using System;
using System.Runtime.InteropServices;

namespace AppointmentSync
{
    #region Event args

    /// <summary>
    /// Аргументы события с моментом времени и суммой
    /// </summary>
    [ComVisible(true)]
    public class TimedAmountEventArgs : EventArgs
    {
        /// <summary>
        /// Both values are set only in the constructor and exposed through getters, so an instance
        /// does not change after creation.
        /// </summary>
        private DateTime timestamp;
        private decimal amount;

        #region Инициализация

        /// <summary>
        /// Инициализация класса
        /// </summary>
        /// <param name="nRec">Момент времени</param>
        /// <param name="nAProgress">Сумма</param>
        public TimedAmountEventArgs(DateTime nRec, decimal nAProgress)
        {
            timestamp = nRec;
            amount = nAProgress;
        }
        #endregion
        #region Свойства

        /// <summary>
        /// Момент времени
        /// </summary>
        public DateTime GetTimestamp()
        {
            return timestamp;
        }
        /// <summary>
        /// Сумма
        /// </summary>
        public decimal GetAmount()
        {
            return amount;
        }
        #endregion
    }
    #endregion

    /// <summary>
    /// Holds an id and a display label as public fields with no validation. It is visible to COM
    /// callers.
    /// </summary>
    [ComVisible(true)]
    public class TrackedItem
    {
        /// <summary>
        /// Идентификатор
        /// </summary>
        public long Id;
        public string Label;
    }
}
