using System.Data;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate
{
    /// <summary>
    /// The reads and writes of the upgrade steps: each runs on the
    /// updater's connection inside its transaction (none on Access), values go as parameters given
    /// in name/value pairs ("@id", id, …).
    /// </summary>
    internal static class StepCommands
    {
        public static DataTable Select(IDbConnection connection, IDbTransaction transaction, string sql, params object[] parameters)
        {
            using (IDbCommand command = Create(connection, transaction, sql, parameters))
            {
                IDbDataAdapter adapter = connection.GetAdapter();
                adapter.SelectCommand = command;
                var result = new DataSet();
                adapter.Fill(result);
                return result.Tables[0];
            }
        }

        /// <summary>Adds the rows of a select to the table of the data set named table.</summary>
        public static void Fill(DataSet dataSet, string table, IDbConnection connection, IDbTransaction transaction, string sql, params object[] parameters)
        {
            using (IDbCommand command = Create(connection, transaction, sql, parameters))
            {
                IDbDataAdapter adapter = connection.GetAdapter();
                adapter.TableMappings.Add("Table", table);
                adapter.SelectCommand = command;
                adapter.Fill(dataSet);
            }
        }

        public static int Execute(IDbConnection connection, IDbTransaction transaction, string sql, params object[] parameters)
        {
            using (IDbCommand command = Create(connection, transaction, sql, parameters))
                return command.ExecuteNonQuery();
        }

        private static IDbCommand Create(IDbConnection connection, IDbTransaction transaction, string sql, object[] parameters)
        {
            IDbCommand command = DBUpdateFactory.CreateDbCommand(sql, connection);
            command.Transaction = transaction;
            for (int i = 0; i + 1 < parameters.Length; i += 2)
                command.AddWithValue((string)parameters[i], parameters[i + 1]);
            return command;
        }
    }
}
