/*
 * Extension methods on IDbConnection that tell the two providers apart by exact connection type.
 * They also add command parameters whose type mapping depends on that provider: DateTime becomes
 * an OLE DB Date for MS Access, and Currency becomes Numeric(19,4) for PostgreSQL.
 */
using Npgsql;
using System;
using System.Data;

namespace GARTARO.DBHelpers.Externals
{
    /// <summary>
    /// Методы расширения IDbConnection
    /// </summary>
    internal static class IDbConnectionExternal
    {
        /// <summary>
        /// The casts assume the parameter was created by the same provider as the connection. Every
        /// other combination of provider and type falls through to a plain DbType assignment.
        /// </summary>
        private static void SetParameterDbType(this IDbConnection conn, IDataParameter parameter, DbType prmType)
        {
            if ((conn.IsMSAccess()) && (prmType == DbType.DateTime))
            {
                (parameter as System.Data.OleDb.OleDbParameter).OleDbType = System.Data.OleDb.OleDbType.Date;
                return;
            }

            if ((conn.IsPG()) && (prmType == DbType.Currency))
            {
                //Postgresql не поддерживает тип Money
                (parameter as NpgsqlParameter).NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric;
                (parameter as NpgsqlParameter).Precision = 19; //19,4
                (parameter as NpgsqlParameter).Scale = 4;    //19,4

                return;
            }

            parameter.DbType = prmType;
        }

        /// <summary>
        /// Проверяет тип у IDbConnection - MsAccess или нет
        /// </summary>
        public static bool IsMSAccess(this IDbConnection conn)
        {
            // Uses exact type equality, so a subclass of OleDbConnection, a wrapper or null all
            // give false; IsPG below works the same way.
            return (conn?.GetType().Equals(typeof(System.Data.OleDb.OleDbConnection))) ?? false;
        }

        /// <summary>
        /// Проверяет тип у IDbConnection - PostgreSQL или нет
        /// </summary>
        public static bool IsPG(this IDbConnection conn)
        {
            return (conn?.GetType().Equals(typeof(NpgsqlConnection))) ?? false;
        }

        /// <summary>
        /// Добавляет параметр без его значения
        /// </summary>
        public static void AddParameterWithoutValue(this IDbConnection conn, IDbCommand command, string parameterName, DbType dbType, int size, string sourceColumn)
        {

            // Value is left unset; SourceColumn names the DataRow column from which a data adapter
            // takes the value. The type is set after Size, through the provider-specific mapping
            // above.
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.Size = size;
            conn.SetParameterDbType(parameter, dbType);
            parameter.SourceColumn = sourceColumn;

            command.Parameters.Add(parameter);
        }
    }
}
