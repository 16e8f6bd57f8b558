/*
 * Lists and inserts response entries that belong to a request packet, over one connection fixed at
 * construction. LoadProcessRecords reads matching rows by column position into
 * ClaimGroupMembership objects, binding a false deleted flag alongside the packet id.
 * InsertProcessEntry writes one entry under a newly generated id and returns it. Any failure is
 * rethrown as ApplicationException with a resource message and the original exception inside.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using App.Resources;

using GARTARO.DBHelpers;

namespace Contacts
{
    /// <summary>
    /// Обработка данных DAL для Responses.Base
    /// </summary>
    internal class ProcessEntryStore
    {

        /// <summary>
        /// Held for the store's lifetime. Commands are created from it, but it is never opened or
        /// closed here.
        /// </summary>
        private IDbConnection connection;


        public ProcessEntryStore(IDbConnection conn)
        { connection = conn; }




        /// <summary>
        /// Выборка данных
        /// </summary>
        /// <param name="idRequestPacket">ID Запроса на вымогание ответов</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public IEnumerable<DataAccess2.ClaimGroupMembership> LoadProcessRecords(Guid idRequestPacket, IDbTransaction tran = null)
        {

           StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.ResponseSelectSql());
            sqlString.Append(StringTable.ResponseFromSql());
            // The select must return the entry id at ordinal 0 and two optional ids at ordinals 1
            // and 2, since the loop reads by position.
            sqlString.Append(StringTable.ResponseWhereSql());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    // The deleted flag is always bound as false, so this method offers callers no
                    // way to ask for deleted rows.
                    cmd.AddParameterWithValue(StringTable.ParamIsDeleted(), DbType.Boolean, false);
                    cmd.AddParameterWithValue(StringTable.LocalText649(), DbType.Guid, idRequestPacket);

                    List<DataAccess2.ClaimGroupMembership> responseCompact = new List<DataAccess2.ClaimGroupMembership>();
                    using (IDataReader dataR = cmd.ExecuteReader())
                    {
                        while (dataR.Read())
                        {
                            DataAccess2.ClaimGroupMembership tmp = new DataAccess2.ClaimGroupMembership();
                            // Ordinal 0 is read without a null check. Ordinals 1 and 2 are wrapped
                            // as Guid? only when not null and are otherwise left unset.
                            tmp.MembershipId(dataR.GetGuid(0));
                            if(!dataR.IsDBNull(1))
                                tmp.GroupId(new Guid?(dataR.GetGuid(1)));
                            if (!dataR.IsDBNull(2))
                                tmp.PreviousMembershipId(new Guid?(dataR.GetGuid(2)));

                            responseCompact.Add(tmp);
                        }
                    }

                    return responseCompact;
                    
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.ResponseSelectError(), ex);
            }
        }




        /// <summary>
        /// Сохранение данных
        /// </summary>
        /// <param name="idRequestPacket">ID пакета запроса</param>
        /// <param name="idManproc">ID Дела о банкротстве</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public System.Guid InsertProcessEntry(System.Guid idRequestPacket, System.Guid idManproc, IDbTransaction tran = null)
        {
            // The entry id is generated here and returned only if the insert does not throw.
            Guid idResponse = System.Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.ResponseInsertSql());
            sqlString.Append(StringTable.ResponseColumnsSql1());
            sqlString.Append(StringTable.ResponseColumnsSql2());
            sqlString.Append(StringTable.SqlValuesClause());
            // The value fragments must reference the three parameters bound below.
            sqlString.Append(StringTable.ResponseValuesSql1());
            sqlString.Append(StringTable.ResponseValuesSql2());
            sqlString.Append(StringTable.ResponseValuesSql3());
            sqlString.Append(StringTable.ResponseValuesSql4());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    cmd.AddParameterWithValue(StringTable.ParamResponseEntryId(), DbType.Guid, idResponse);
                    cmd.AddParameterWithValue(StringTable.ParamManprocId(), DbType.Guid, idManproc);
                    cmd.AddParameterWithValue(StringTable.ParamRequestPacketId(), DbType.Guid, idRequestPacket);
                    cmd.ExecuteNonQuery();
                }

                // Returned after the command is disposed. On failure the generated id is lost, and
                // the caller gets the response insert error.
                return idResponse;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.ResponseInsertError(), ex);
            }
        }
    }
}
