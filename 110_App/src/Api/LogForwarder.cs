/*
 * Exposes a log4net logger to COM callers so they can write debug messages through it.
 */
namespace Api
{
    /// <summary>
    ///  Передает отладочные сообщения в журнал.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LogForwarder
    {
        #region Поля

        private log4net.ILog logger;

        #endregion

        #region Конструкторы

        /// <summary>
        /// The logger is stored without a check, so passing null makes every WriteDebug call throw.
        /// </summary>
        public LogForwarder(log4net.ILog log)
        {
            logger = log;
        }

        #endregion

        #region Методы

        public void WriteDebug(object value)
        {
            logger.Debug(value);
        }

        #endregion
    }
}
