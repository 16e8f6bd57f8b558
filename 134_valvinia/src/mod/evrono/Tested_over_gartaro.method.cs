using valvinia.db;
using System;

namespace valvinia.mod.evrono
{
    /// <summary>
    /// Базовый метод
    /// </summary>
    public partial class Tested_over_gartaro : IMethod, IDisposable
    {
        #region - service members -

        /// <summary>
        /// Connection, представляющая соединение с базой данных, для которой эта Connection была создана.
        /// </summary>
        protected valvinia.db.IConnection m_connection;

        /// <summary>
        /// This is a short alias for m_connection, used by the queries.
        /// </summary>
        private valvinia.db.IConnection c => m_connection;
        /// <summary>
        /// This is the same connection object viewed through its dialect interface.
        /// </summary>
        private valvinia.db.IDialect d => m_connection;
        /// <summary>
        /// id текущей ManagerProcedure
        /// </summary>
        protected Guid m_current_manproc_id;
        #endregion

        #region - реализация интерфейсов -
        /// <summary>
        /// Returning null gives the remoting object an unlimited lease. It is never collected by
        /// lease expiry and lives until its application domain unloads.
        /// </summary>
        public override object InitializeLifetimeService() { return null; }// время жизни созданного экземпляра - весь процесс

        /// <summary>
        /// Nothing is released here. The connection passed in is not disposed by this class.
        /// </summary>
        public void Dispose()
        {
        }
        #endregion

        #region framework code -

        /// <summary>
        /// Службе подписи DSM_UTIL следует подписать и отправить пакет.
        /// </summary>
        protected const string CLICK_SIGN_AND_SEND = "CLICK_SIGN_AND_SEND";
        /// <summary>
        /// Службе подписи DSM_UTIL следует только подписать полученный пакет.
        /// </summary>
        protected const string SIGN_BY_DSM_UTIL = "SIGN_BY_DSM_UTIL";

        #endregion
    }
}
