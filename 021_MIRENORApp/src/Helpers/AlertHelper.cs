using MIRENOR.App.Core.Alert;
using System.Windows.Forms;

namespace MIRENOR.App.Helpers
{
    /// <summary>
    /// Класс сообщений. В том числе - для MVC.
    /// </summary>
    internal static class AlertHelper
    {
        /// <summary>
        /// Класс сообщений.
        /// </summary>
        private static IAlert _alert;

        /// <summary>
        /// Статический конструктор класса.
        /// </summary>
        static AlertHelper()
        {
            // Every call goes through this single IAlert created once here, so swapping the
            // implementation changes how all message boxes in the program look and behave.
            _alert = new Alert();
        }

        /// <summary>
        /// Информационное сообщение.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Info(IWin32Window owner, string message)
        {
            _alert.Info(owner, message);
        }

        /// <summary>
        /// Ошибка.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Error(IWin32Window owner, string message)
        {
            _alert.Error(owner, message);
        }

        /// <summary>
        /// Предупреждающее сообщение.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Warning(IWin32Window owner, string message)
        {
            _alert.Warning(owner, message);
        }

        /// <summary>
        /// Да / Нет. 
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение (текст, что да, и что нет).</param>
        /// <returns>true, если нажата кнопка "да".</returns>
        public static bool YesNo(IWin32Window owner, string message)
        {
            // Blocks the calling thread until the user answers, so call it on the UI thread or
            // through AlertInvoker.
            return _alert.YesNo(owner, message);
        }

        /// <summary>
        /// Same contract as YesNo: returns true only when the user picks "yes"; the warning variant
        /// differs only in how the underlying IAlert presents the question.
        /// </summary>
        public static bool YesNoWarning(IWin32Window owner, string message)
        {
            return _alert.YesNoWarning(owner, message);
        }
    }
}
