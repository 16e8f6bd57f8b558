/*
 * Reads act1986license ids for a person and clones rows of that table under a new person id, using
 * the caller's connection and optional transaction. GetRecordIds collects the ids into a list.
 * InsertRecord builds the INSERT ... SELECT text once per instance from the table's columns, then
 * reuses it. Any failure in either method is rethrown as ApplicationException with the original as
 * inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.DBHelpers;
using JetBrains.Annotations;

namespace Contacts
{
    internal class AuditWriter
    {
        /// <summary>
        /// Null until the first InsertRecord call builds it from the table's columns at that
        /// moment.
        /// </summary>
        private string insertCommandText;

        [NotNull]
        public IEnumerable<Guid> GetRecordIds(Guid personId, [NotNull] IDbConnection connection, [CanBeNull] IDbTransaction transaction = null)
        {
            var commandText = @"SELECT act1986license_id FROM act1986license "+
                          @"WHERE person_id = @person_id" +
                          @" AND deleted = false AND sys = false;";

            try
            {
                
                // Ids are collected into a list, so the reader is closed before the caller runs
                // inserts on the same connection.
                var ids = new List<Guid>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = commandText;
                    command.Transaction = transaction;
                  
                    command.AddParameterWithValue( @"person_id", DbType.Guid, personId);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {

                            ids.Add(reader.GetGuid(0));

                        }

                    }
                }

                return ids;
            }
            
            catch (Exception ex)
            {
                throw new ApplicationException("Err act1986license. Get license id by person id. Failed to read act1986license.", ex);
            }
        }

        public void InsertRecord
            (Guid oldPersonId, Guid newPersonId, 
              IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            { 
                // Columns are read once per writer, so a later schema change is not seen by this
                // instance.
                if(string.IsNullOrEmpty(insertCommandText)) BuildInsertCommandText(connection);

                using (var command = connection.CreateCommand())
                {
                    command.CommandText = insertCommandText;
                    command.Transaction = transaction;

                    // Each copy gets a fresh primary key, while the old id picks the source row in
                    // the WHERE clause.
                    command.AddParameterWithValue(@"act1986license_id", DbType.Guid, Guid.NewGuid());

                    command.AddParameterWithValue(@"person_id_new", DbType.Guid, newPersonId);
                    command.AddParameterWithValue(@"person_id_old", DbType.Guid, oldPersonId);

                    command.ExecuteNonQuery();

                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Err update act1986license. Community management", ex);
            }
        }

        private void BuildInsertCommandText(IDbConnection connection)
        {
            // Every column except the key and person_id is kept, sorted by name. The one joined
            // list fills both the INSERT and the SELECT, so values line up by position.
            var columns = from DataColumn 
                         column in DBCommandsHelper.GetTableColumns(connection, @"act1986license")
                     select column.ColumnName
                        into name
                     where name!= @"act1986license_id" && name != @"person_id"
                     orderby name
                     select name;
            string columnList = string.Join(", ", columns);

            // For columns a and b this yields INSERT INTO act1986license(act1986license_id,
            // person_id, a, b) SELECT @act1986license_id, @person_id_new, a, b FROM act1986license
            // WHERE act1986license_id = @person_id_old.
            var commandText = @"INSERT INTO act1986license("
                          + @"act1986license_id, person_id, " + columnList
                          + @") SELECT @act1986license_id, @person_id_new, " + columnList
                          + @" FROM act1986license WHERE act1986license_id = @person_id_old";

            insertCommandText = commandText;
        }
    }
}
