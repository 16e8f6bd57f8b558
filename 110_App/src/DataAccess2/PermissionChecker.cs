using System;
using System.Data;

namespace DataAccess2
{
    /// <summary>
    /// Класс вспомогательных процедур
    /// </summary>
    class PermissionChecker
    {
        /// <summary>
        /// Подключение
        /// </summary>
        private IDbConnection medialog;

        /// <summary>
        /// ID кода текущей системы 
        /// </summary>
        private readonly Guid currsystemid = new Guid(App.Resources.StringTable.cPZ());

        /// <summary>
        /// ID кода текущей системы (АМОД)
        /// </summary>
        private readonly Guid modsystemid = new Guid(App.Resources.StringTable.BJw());

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="medialog">Подключение</param>
        public PermissionChecker(IDbConnection medialog)
        {
            // The field initializers parse both system IDs before this runs; a malformed resource
            // string throws FormatException out of the constructor.
            this.medialog = medialog;
        }

        /// <summary>
        /// Проверка исполнительного листа на наличие проверок на дошрочное прекращение производства по делу
        /// </summary>
        /// <param name="elguid">ID экземпляра исполнительного листа</param>
        public bool IsAuthorized(Guid elguid) 
        {
            string query = App.Resources.StringTable.cPz();

            try
            {
                using (IDbCommand cmd = medialog.CreateCommand())
                {
                    cmd.CommandText = query;
                    //добаввляем параметры
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, App.Resources.StringTable.LocalText649(), DbType.Guid, elguid);

                    object obj = cmd.ExecuteScalar();
                   
                    // If there is no row or the value is NULL, the document is not from this
                    // system, so the result is false.
                    if (obj != null && obj != DBNull.Value)
                    {
                        // Unboxing requires the provider to return a System.Guid.
                        Guid sId = (Guid)obj;
                        // The result is true only for the two known system IDs; any other issuer
                        // gives false.
                        return sId == currsystemid || sId == this.modsystemid;
                    }
                    return false;

                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(App.Resources.StringTable.cpA(), ex);
            }
        }
    }
}
