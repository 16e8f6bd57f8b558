using System;
using System.Data;
using Npgsql;
using OBVEVO.Data;
using NpgsqlTypes;
using System.Data.OleDb;

namespace OBVEVO.DBUpdate
{
    /// <summary>
    /// Picks the ADO.NET command and adapter classes that match the runtime type of the connection
    /// passed in.
    /// </summary>
    public static class DBUpdateFactory
    {
        /// <summary>
        /// Создает объект на тип подключения
        /// </summary>
        /// <param name="commandText"></param>
        /// <param name="conn"></param>
        /// <returns></returns>
        public static IDbCommand CreateDbCommand(string commandText, IDbConnection conn)
        {
            // The command comes from the connection itself, so it is bound to that provider. The
            // caller still has to attach any transaction.
            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = commandText;
            return cmd;
        }

        /// <summary>
        /// Возвращает тип адаптера в зависимости от типа подключения
        /// </summary>
        /// <param name="conn"></param>
        /// <returns></returns>
        public static IDbDataAdapter GetAdapter(IDbConnection conn)
        {
            // Only Npgsql and OLE DB connections are accepted. Any other connection type throws
            // here rather than falling back to a generic adapter.
            if (conn is NpgsqlConnection)
                return new NpgsqlDataAdapter();
            else if (conn is OleDbConnection)
                return new OleDbDataAdapter();
            else
                throw new NotImplementedException("Данный тип подключения не поддерживается");
        }
    }
}
