/*
 * Loads the report rows for one Guid by running a fixed query and turning each result row into an
 * Account2. BuildReportQuery supplies the command text, LoadReportRows binds the id and reads, and
 * any failure reaches the caller as DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Data4;
using App.Resources;
using DataSync;
using Reports2;

namespace App.Core
{
    internal class ReportLoader
    {
        public static List<Account2> LoadReportRows(IDbConnection connection, Guid id)
        {
            try
            {
                List<Account2> rows = new List<Account2>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = BuildReportQuery();
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Account2 is built from the reader's current row, so it has to be
                            // created before the next Read call moves the reader on.
                            rows.Add(new Account2(reader));
                        }
                    }
                    return rows;
                }
            }
            catch (Exception ex)
            {
                // Every error in this block, from command creation to a failing Account2
                // constructor, is rethrown with the original as inner exception; a query with no
                // rows is not an error and returns an empty list.
                throw new DataAccessException(StringTable.ReportLoadError(), ex);
            }
        }

        /// <summary>
        /// Joins the four StringTable query lines, each followed by a line break, into one command
        /// text.
        /// </summary>
        private static string BuildReportQuery()
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.ReportQueryLine1());
            query.AppendLine(StringTable.ReportQueryLine2());
            query.AppendLine(StringTable.ReportQueryLine3());
            query.AppendLine(StringTable.ReportQueryLine4());
            return query.ToString();
        }
    }
}
