/*
 * Reads and inserts the team links of a manager procedure with ADO.NET commands whose SQL text and
 * parameter names come from StringTable. GetTeamIds returns the stored ids for one procedure, and
 * InsertProcedureTeam adds one link and returns its new id. Both wrap failures in an
 * ApplicationException that carries the original error.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Resources;

namespace Contacts
{
    internal class ManagerProcedureTeamRepository
    {
        public const string SelectTeamIdsSql = "SELECT team_id FROM ManagerProcedureTeam WHERE manproc_id=@manproc_id";
        /// <summary>
        /// Adds every column of every row as a GUID, so a single-column result gives one id per
        /// row, and the list is empty when nothing matches. Each value must be a non-null GUID, or
        /// the read fails and is wrapped. The transaction is optional.
        /// </summary>
        public static IEnumerable<Guid> GetTeamIds(Guid manprocId, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                List<Guid> teamIds = new List<Guid>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.cuJ();
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manprocId);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            for (int index = 0; index < reader.FieldCount; index++)
                            {
                                teamIds.Add(reader.GetGuid(index));
                            }
                        }
                    }
                }
                return teamIds;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cuj(), ex);
            }
        }
        /// <summary>
        /// Creates the new row id on the client before the insert and returns it only after
        /// ExecuteNonQuery succeeds, so a caller never gets an id for a failed insert. The SQL
        /// comes from StringTable fragments whose order must match the three parameters. The
        /// transaction is assigned without a null check.
        /// </summary>
        public static Guid InsertProcedureTeam(Guid procedureId, Guid memberId, IDbConnection connection, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.cuK());
            sql.Append(StringTable.cuk());
            sql.Append(StringTable.cuL());
            sql.Append(StringTable.cul());
            sql.Append(StringTable.cuM());
            sql.Append(StringTable.cum());
            sql.Append(StringTable.cuN());
            sql.Append(StringTable.cun());
            sql.Append(StringTable.aki());
            sql.Append(StringTable.acP());
            sql.Append(StringTable.cuO());
            sql.Append(StringTable.cuL());
            sql.Append(StringTable.cul());
            sql.Append(StringTable.cuo());
            sql.Append(StringTable.cum());
            sql.Append(StringTable.cuN());
            sql.Append(StringTable.cun());
            sql.Append(StringTable.cuP());
            sql.Append(StringTable.cup());
            try
            {
                Guid newId = Guid.NewGuid();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNJ(), DbType.Guid, newId);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, memberId);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(command, StringTable.aNK(), DbType.Guid, procedureId);
                    command.ExecuteNonQuery();
                }
                return newId;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cuQ(), ex);
            }
        }
    }
}
