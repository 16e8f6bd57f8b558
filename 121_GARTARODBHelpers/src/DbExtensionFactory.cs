/*
 * Picks the IDbParamExtension for a connection's provider. It tests MS Access before PostgreSQL
 * and throws NotSupportedException for any other connection.
 */
using System;
using System.Data;

namespace GARTARO.DBHelpers
{
    public static class DBExtensionFactory
    {
        public static IDbParamExtension Create(IDbConnection conn)
        {
            if (DBCommandsHelper.IsMSAccess(conn))
            {
                return new MSAccessExtension();
            }

            if (DBCommandsHelper.IsPostgresql(conn))
            {
                return new PostgreSQLExtension();
            }

            throw new NotSupportedException("Неизвестный тип подключения к БД");
        }
    }
}
