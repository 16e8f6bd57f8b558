/*
 * A WebClient with an IsWorking flag that the BaseAPI pool uses to tell busy clients from free
 * ones.
 */
using System.Net;

namespace OBVEVO.Analytics.API
{
    public class NetClient : WebClient
    {
        #region Приватные переменные

        /// <summary>
        /// Set by the pool when the client is handed out and cleared when a request finishes; the
        /// client never changes it itself.
        /// </summary>
        private bool _IsWorking;

        #endregion
        
        #region Конструкторы

        public NetClient()
        {
            IsWorking = false;
        }

        #endregion

        #region Свойства
        
        /// <summary>
        /// Выполяет ли запрос.
        /// </summary>
        public bool IsWorking
        {
            get
            {
                return _IsWorking;
            }
            set
            {
                _IsWorking = value;
            }
        }
        
        #endregion
    }
}
