using System;
using System.Windows.Forms;

namespace MIRENOR.App.Helpers
{
    /// <summary>
    /// Класс для вызова окон сообщений из отличных от формы потоков.
    /// </summary>
    internal static class AlertInvoker
    {
        /// <summary>
        /// Информационное сообщение.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Info(Form owner, string message)
        {
            // Safe to call from a worker thread: the box is shown on the owner's UI thread, and
            // the call returns only after the user closes it.
            InvokeMessageNoResult(new Action<IWin32Window, string>(AlertHelper.Info), owner, message);
        }

        /// <summary>
        /// Ошибка.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Error(Form owner, string message)
        {
            InvokeMessageNoResult(new Action<IWin32Window, string>(AlertHelper.Error), owner, message);
        }

        /// <summary>
        /// Предупреждающее сообщение.
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение.</param>
        public static void Warning(Form owner, string message)
        {
            InvokeMessageNoResult(new Action<IWin32Window, string>(AlertHelper.Warning), owner, message);
        }

        /// <summary>
        /// Да / Нет. 
        /// </summary>
        /// <param name="owner">Владелец окна сообщения.</param>
        /// <param name="message">Сообщение (текст, что да, и что нет).</param>
        /// <returns>true, если нажата кнопка "да".</returns>
        public static bool YesNo(Form owner, string message)
        {
            return InvokeMessageWithBoolResult(new Func<IWin32Window, string, bool>(AlertHelper.YesNo), owner, message);
        }

        public static bool YesNoWarning(Form owner, string message)
        {
            return InvokeMessageWithBoolResult(new Func<IWin32Window, string, bool>(AlertHelper.YesNoWarning), owner, message);
        }

        /// <summary>
        /// Control.Invoke runs the delegate synchronously on the thread that owns the form and
        /// blocks the caller until the box is closed. Invoke throws if the form's handle has not
        /// been created yet or is already destroyed.
        /// </summary>
        private static void InvokeMessageNoResult(Action<IWin32Window, string> showMessageMethod, Form form, string message)
        {
            form.Invoke(showMessageMethod, form, message);
        }

        /// <summary>
        /// Invoke returns the delegate's result boxed as object, so it is unboxed here. The catch
        /// turns a FormatException into "no". Any other exception, including an
        /// InvalidCastException from a null or non-bool result, still reaches the caller.
        /// </summary>
        private static bool InvokeMessageWithBoolResult(Func<IWin32Window, string, bool> showMessageMethod, Form form, string message)
        {
            var result = form.Invoke(showMessageMethod, form, message);
            try
            {
                return (bool)result;
            }
            catch (FormatException)
            {
                return false;
            }
        }
    }
}
