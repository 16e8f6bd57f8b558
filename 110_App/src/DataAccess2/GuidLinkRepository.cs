/*
 * Reads and inserts link rows on a connection given at construction, building SQL from StringTable
 * fragments and binding parameters through DBCommandsHelper. The lookup returns first-column Guids
 * for an author id. The insert generates its own row id with Guid.NewGuid and returns it after the
 * command succeeds.
 */
using GARTARO.DBHelpers;
using App.Resources;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace DataAccess2
{
    internal class GuidLinkRepository
    {
        private IDbConnection connection;

        public GuidLinkRepository(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Returns the first column of every matching row as a Guid. An empty result gives an empty
        /// list, and a DBNull in that column makes GetGuid throw, which is wrapped in
        /// ApplicationException.
        /// </summary>
        public List<Guid> GetLinkedIds(Guid authorId, IDbTransaction transAuthor = null)
        {
            List<Guid> list = new List<Guid>();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cqj());
            builder.Append(StringTable.cqK());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transAuthor;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.aNN(), DbType.Guid, authorId);
                    using (System.Data.IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            list.Add(reader.GetGuid(0));
                        }
                    }
                }
                return list;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqk(), ex);
            }
        }

        /// <summary>
        /// childEventId is optional and passes through DbValue before binding, while the generated
        /// id, appointmentId and authorId are bound directly.
        /// </summary>
        public Guid InsertLink(Guid authorId, Guid appointmentId, Guid? childEventId, IDbTransaction transAuthor = null)
        {
            Guid guid = Guid.NewGuid();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cqL());
            builder.Append(StringTable.cql());
            builder.Append(StringTable.acP());
            builder.Append(StringTable.cqM());
            builder.Append(StringTable.cqm());
            builder.Append(StringTable.cqN());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transAuthor;
                    // The binding order (new id, appointment, child event, author) differs from
                    // the argument order and must match the placeholder order for positional
                    // providers.
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.cqn(), DbType.Guid, guid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, appointmentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqO(), DbType.Guid, DBCommandsHelper.DbValue(childEventId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqo(), DbType.Guid, authorId);
                    command.ExecuteNonQuery();
                    // The id is returned only when ExecuteNonQuery does not throw; the affected
                    // row count is not checked.
                    return guid;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqP(), ex);
            }
        }

    }
}
