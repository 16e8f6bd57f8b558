/*
 * Reads and writes one JSON-serialized Результаты value per owner id through ADO.NET commands
 * whose SQL text and parameter names come from StringTable. Both methods bind the owner id under
 * the parameter name StringTable.CML(). The connection is used as given and is neither opened nor
 * closed here.
 */
using System;
using System.Data;
using App.Resources;
using OBVEVO.Domain.FA;

namespace Persistence
{
    public class AnalysisResultsStore
    {
        public static Результаты LoadResults(IDbConnection connection, Guid ownerId)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText = StringTable.CyW();
                var param1 = command.CreateParameter();
                param1.ParameterName = StringTable.CML();
                param1.Value = ownerId;
                command.Parameters.Add(param1);

                // Only the first column of the first row is read. If there is no row or the value
                // is a database null, the method falls through and returns a new empty Результаты
                // instead of null.
                using (var reader = command.ExecuteReader())
                {
                    if (reader.Read() && !reader.IsDBNull(0))
                        return Результаты.FromJSON(reader[0].ToString());
                }
            }

            return new Результаты();
        }

        public static void SaveResults(IDbConnection connection, Guid ownerId, Результаты results)
        {
            using (var command = connection.CreateCommand())
            {
                // The JSON of results is bound under StringTable.CyX(). The row count returned by
                // ExecuteNonQuery is not checked.
                command.CommandText = StringTable.Cyw();
                var param1 = command.CreateParameter();
                param1.ParameterName = StringTable.CyX();
                param1.Value = results.ToJSON();
                command.Parameters.Add(param1);

                var param2 = command.CreateParameter();
                param2.ParameterName = StringTable.CML();
                param2.Value = ownerId;
                command.Parameters.Add(param2);

                command.ExecuteNonQuery();
            }
        }

    }
}
