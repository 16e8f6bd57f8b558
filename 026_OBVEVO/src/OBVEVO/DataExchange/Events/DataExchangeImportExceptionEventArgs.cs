using System;

namespace OBVEVO.DataExchange.Events
{
    /// <summary>
    /// Событие об ошибке при импорте
    /// </summary>
    public class DataExchangeImportExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// Возникшая при попытке импорта/скачивания файлов/логина в сервис ошибка
        /// </summary>
        private Exception error;

        /// <summary>
        /// Возникшая при попытке импорта/скачивания файлов/логина в сервис ошибка
        /// </summary>
        public Exception Error { get => this.error; set => this.error = value; }

        /// <summary>
        /// Ctor (1)
        /// </summary>
        public DataExchangeImportExceptionEventArgs(Exception err)
        {
            // The error is stored as given and may be null.
            Error = err;
        }
    }
}
