namespace Configuration
{
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using OBVEVO.Data;

    /// <summary>
    /// Выгрузка результата запроса в текстовый файл
    /// </summary>
    internal class QueryExporter
    {
        /// <summary>
        /// Выполняет запрос и пишет каждую строку результата через ";".
        /// </summary>
        /// <param name="query">The query.</param>
        /// <param name="writer">The writer.</param>
        public static void ExportQuery(string query, StreamWriter writer)
        {
            DB.OpenDatabaseConnectionBySettingsConfig(false);
            IDbCommand command = DB.g_Connection.CreateCommand();
            command.CommandText = query;
            using IDataReader reader = command.ExecuteReader();
            if (reader != null)
            {
                while (reader.Read())
                {
                    IList<string> values = new List<string>();
                    for (int index = 0; index < reader.FieldCount; index++)
                    {
                        values.Add(reader[index].ToString());
                    }

                    writer.WriteLine(string.Join(";", values.ToArray()));
                }
            }
        }
    }
}
