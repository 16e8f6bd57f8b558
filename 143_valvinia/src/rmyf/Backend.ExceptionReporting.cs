/*
 * Forwards an exception's full type name, message and stack trace to the host link
 * связь_с_LORDATEC. Nothing is logged or rethrown here.
 */
using System;

namespace valvinia.rmyf
{
    public partial class Backend
    {

        /// <summary>
        /// Передать сведения об исключении в LORDATEC.
        /// </summary>
        public void Зарегистрировать_Exception(Exception ex) {
            var ExceptionFullName = ex.GetType().FullName;
            var Message = ex.Message;
            var StackTrace = ex.StackTrace.ToString();
            связь_с_LORDATEC.Зарегистрировать_Exception(ExceptionFullName, Message, StackTrace);
        }

    }
}
