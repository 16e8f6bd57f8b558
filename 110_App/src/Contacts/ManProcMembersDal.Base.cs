/*
 * Reads and inserts case-member rows and their position rows over one connection fixed at
 * construction. LoadRecipients returns a case's members as ClaimManagerLink objects read by column
 * position. LoadAddresses returns one member's position rows through the helper's row mapper.
 * InsertRecipient and InsertAddress build the same insert from shared fragments and swap in other
 * column names when the connection is MS Access. They differ in two value fragments, in binding a
 * metadata person id or a position text, and in their error message. Each insert returns a newly
 * generated id once the statement succeeds.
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
    /// Обработка данных DAL для ManProcMembers
    /// </summary>
    internal class RecipientStore
    {

        /// <summary>
        /// Held for the store's lifetime and never opened or closed here; every command is created
        /// from it.
        /// </summary>
        private IDbConnection connection;


        public RecipientStore(IDbConnection conn)
        { connection = conn; }




        /// <summary>
        /// Выборка данных сущности "Лицо по делу"
        /// </summary>
        /// <param name="idManProc">ID Дела о банкротстве</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public IEnumerable<DataAccess2.ClaimManagerLink> LoadRecipients(Guid idManProc, IDbTransaction tran = null)
        {
            StringBuilder sqlString = new StringBuilder();
            // The select must return the member id, its parent id and an optional third id at
            // ordinals 0, 1 and 2, because the loop below reads by position.
            sqlString.Append(StringTable.MemberSelectSql());
            sqlString.Append(StringTable.MemberFromSql());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    // Assigned even when null, so a call without a transaction argument runs a
                    // command with no transaction set.
                    cmd.Transaction = tran;
                    cmd.AddParameterWithValue(StringTable.LocalText649(), DbType.Guid, idManProc);

                    List<DataAccess2.ClaimManagerLink> manProcMembers = new List<DataAccess2.ClaimManagerLink>();
                    using (IDataReader dataR = cmd.ExecuteReader())
                    {
                        while (dataR.Read())
                        {
                            DataAccess2.ClaimManagerLink tmp = new DataAccess2.ClaimManagerLink();
                            // Ordinals 0 and 1 are read without a null check, so those columns
                            // must not be null. Ordinal 2 is optional and stays unset when null.
                            tmp.LinkId(dataR.GetGuid(0));
                            tmp.ParentLinkId(dataR.GetGuid(1));
                            if (!dataR.IsDBNull(2))
                                tmp.ClosingLinkId(new Guid?(dataR.GetGuid(2)));

                            manProcMembers.Add(tmp);
                        }
                    }

                    // Returned inside the using block. The reader is already closed, and the
                    // command is disposed as the method leaves.
                    return manProcMembers;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MemberSelectError(), ex);
            }
        }





        /// <summary>
        /// Сохранение данных сущности "Лицо по делу"
        /// </summary>
        /// <param name="idManProcMembers">ID Лица для сохранения</param>
        /// <param name="idManProc">ID Дела о банкротстве</param>
        /// <param name="idMetadataPerson">ID Персоны из метаданных</param>
        /// <param name="idBankrupt">ID Банкрота</param>
        /// <param name="idMemberBankrupt">ID Персоны, выполняющей роли на стороне банкрота</param>
        /// <param name="tran">Иннициализированная транзакция. Опционально</param>
        /// <returns></returns>
        public System.Guid InsertRecipient(Guid idManProcMembers
                            , Guid idManProc
                            , Guid idMetadataPerson
                            , Guid? idBankrupt
                            , Guid? idMemberBankrupt
                            , IDbTransaction tran = null)
        {
            // The new row's id is generated here, not by the database, and returned only after
            // ExecuteNonQuery succeeds. idManProcMembers is a separate value, bound to the
            // member-work parameter.
            Guid result = System.Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();
            // MS Access gets its own pair of post column names. The chosen names go into both the
            // column list and the value list, so the two halves stay aligned.
            bool msAccess = DBCommandsHelper.IsMSAccess(connection);
            var prmPersonPostID = msAccess ? StringTable.NgPersonPostColumn() : StringTable.PersonPostColumn();
            var prmOrgPostID = msAccess ? StringTable.NgOrgPostColumn() : StringTable.OrgPostColumn();

            sqlString.Append(StringTable.MemberInsertSql());
            sqlString.AppendFormat(StringTable.MemberPersonPostColumnFormat(), prmPersonPostID);
            sqlString.Append(StringTable.MemberColumnSeparator());
            sqlString.AppendFormat(StringTable.MemberOrgPostColumnFormat(), prmOrgPostID);
            // MemberColumnsSql1, 3 and 4 are appended again in the value half below, so these
            // fragments must read correctly in both the column list and the value list.
            sqlString.Append(StringTable.MemberColumnsSql1());
            sqlString.Append(StringTable.MemberColumnsSql2());
            sqlString.Append(StringTable.MemberColumnsSql3());
            sqlString.Append(StringTable.MemberColumnsSql4());
            sqlString.Append(StringTable.MemberColumnsSql5());
            sqlString.Append(StringTable.SqlValuesClause());
            sqlString.AppendFormat(StringTable.MemberPersonPostValueFormat(), prmPersonPostID);
            sqlString.Append(StringTable.MemberColumnSeparator());
            sqlString.AppendFormat(StringTable.MemberOrgPostValueFormat(), prmOrgPostID);
            sqlString.Append(StringTable.MemberColumnsSql1());
            // This fragment is specific to member rows; InsertAddress puts
            // MemberPostIdentifierValueSql in the same slot.
            sqlString.Append(StringTable.MemberMetadataPersonValueSql());
            sqlString.Append(StringTable.MemberColumnsSql3());
            sqlString.Append(StringTable.MemberColumnsSql4());
            sqlString.Append(StringTable.MemberValuesSql1());
            sqlString.Append(StringTable.MemberValuesSql2());
            sqlString.Append(StringTable.MemberValuesSql3());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;

                    // Six parameters are bound, and the fragments above must reference these
                    // names. The two nullable ids pass through DbValue.
                    cmd.AddParameterWithValue(StringTable.ParamMemberId(), DbType.Guid, result);
                    cmd.AddParameterWithValue(StringTable.ParamManprocId(), DbType.Guid, idManProc);
                    cmd.AddParameterWithValue(StringTable.ParamMetadataPersonId(), DbType.Guid, idMetadataPerson);
                    cmd.AddParameterWithValue(StringTable.ParamBankruptId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(idBankrupt));
                    cmd.AddParameterWithValue(StringTable.ParamMemberBankruptId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(idMemberBankrupt));
                    cmd.AddParameterWithValue(StringTable.ParamMemberWorkId(), DbType.Guid, idManProcMembers);
                    cmd.ExecuteNonQuery();
                }

                // Reached only when the insert did not throw. On failure the generated id is
                // discarded, and the caller gets the member insert error.
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MemberInsertError(), ex);
            }
        }





        /// <summary>
        /// Выборка данных сущности "Должность лица по делу"
        /// </summary>
        /// <param name="idMm">ID Лица по делу</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public IEnumerable<DataAccess2.ItemClaim> LoadAddresses(Guid idMm, IDbTransaction tran = null)
        {
            StringBuilder sqlString = new StringBuilder();
            // Unlike LoadRecipients, the rows are mapped into ItemClaim objects by the helper
            // rather than read by ordinal here.
            sqlString.Append(StringTable.MemberPostSelectSql());
            sqlString.Append(StringTable.MemberPostFromSql());
            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;
                    // The member id is bound under the same parameter-name entry that the case-id
                    // selects use.
                    cmd.AddParameterWithValue(StringTable.LocalText649(), DbType.Guid, idMm);
                    return cmd.GetAllRowsToObjectList<DataAccess2.ItemClaim>();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MemberPostSelectError(), ex);
            }
        }





        /// <summary>
        /// Сохранение данных сущности "Должность лица по делу"
        /// </summary>
        /// <param name="idManProcMembers">ID Лица по делу</param>
        /// <param name="idManproc">ID Дела о банкротстве</param>
        /// <param name="position">Должность</param>
        /// <param name="idPerson">ID Персоны</param>
        /// <param name="idOrganization">ID Организации</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public System.Guid InsertAddress(Guid idManProcMembers, Guid idManproc, string position , Guid? idPerson, Guid? idOrganization,
            IDbTransaction tran = null)
        {
            // Builds the same insert as InsertRecipient, with the same MS Access column
            // substitution, but its value half uses the post-specific person format and identifier
            // fragment.
            Guid result = System.Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();
            bool msAccess = DBCommandsHelper.IsMSAccess(connection);
            var prmPersonPostID = msAccess ? StringTable.NgPersonPostColumn() : StringTable.PersonPostColumn();
            var prmOrgPostID = msAccess ? StringTable.NgOrgPostColumn() : StringTable.OrgPostColumn();

            sqlString.Append(StringTable.MemberInsertSql());
            sqlString.AppendFormat(StringTable.MemberPersonPostColumnFormat(), prmPersonPostID);
            sqlString.Append(StringTable.MemberColumnSeparator());
            sqlString.AppendFormat(StringTable.MemberOrgPostColumnFormat(), prmOrgPostID);
            sqlString.Append(StringTable.MemberColumnsSql1());
            sqlString.Append(StringTable.MemberColumnsSql2());
            sqlString.Append(StringTable.MemberColumnsSql3());
            sqlString.Append(StringTable.MemberColumnsSql4());
            sqlString.Append(StringTable.MemberColumnsSql5());
            sqlString.Append(StringTable.SqlValuesClause());
            sqlString.AppendFormat(StringTable.MemberPostPersonPostValueFormat(), prmPersonPostID);
            sqlString.Append(StringTable.MemberColumnSeparator());
            sqlString.AppendFormat(StringTable.MemberOrgPostValueFormat(), prmOrgPostID);
            sqlString.Append(StringTable.MemberColumnsSql1());
            sqlString.Append(StringTable.MemberPostIdentifierValueSql());
            sqlString.Append(StringTable.MemberColumnsSql3());
            sqlString.Append(StringTable.MemberColumnsSql4());
            sqlString.Append(StringTable.MemberValuesSql1());
            sqlString.Append(StringTable.MemberValuesSql2());
            sqlString.Append(StringTable.MemberValuesSql3());
            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;
                    cmd.AddParameterWithValue(StringTable.ParamMemberId(), DbType.Guid, result);
                    cmd.AddParameterWithValue(StringTable.ParamManprocId(), DbType.Guid, idManproc);
                    // idPerson and idOrganization are bound to the parameters that InsertRecipient
                    // uses for the bankrupt and member-bankrupt ids.
                    cmd.AddParameterWithValue(StringTable.ParamBankruptId(), DbType.Guid, DBCommandsHelper.DbValue(idPerson));
                    cmd.AddParameterWithValue(StringTable.ParamMemberBankruptId(), DbType.Guid, DBCommandsHelper.DbValue(idOrganization));
                    // The position text is bound as a string through DbValue, with no length check
                    // here.
                    cmd.AddParameterWithValue(StringTable.LocalText652(), DbType.String, DBCommandsHelper.DbValue(position));
                    cmd.AddParameterWithValue(StringTable.ParamMemberWorkId(), DbType.Guid, idManProcMembers);
                    cmd.ExecuteNonQuery();
                }

                // Returns the id generated at the top, not idManProcMembers.
                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.MemberPostInsertError(), ex);
            }
        }
    }
}
