/*
 * Carries the exception behind an API failure to OnError handlers; the exception is set only in
 * the constructor because the setter is private.
 */
using System;

namespace OBVEVO.Analytics.API
{
    public class APIEventArgs : EventArgs
    {
        #region Переменные

        private Exception _Exception;

        #endregion

        #region Конструкторы

        public APIEventArgs(Exception e)
        {
            Exception = e;
        }

        #endregion

        #region Свойства

        public Exception Exception
        {
            get
            {
                return _Exception;
            }
            private set 
            {
                _Exception = value;
            }
        }


        #endregion
    }
}
