/*
 * Reads, inserts and updates rows linked to a person and a notice id through a caller-owned
 * connection and transaction. GetSlots reuses the shared join and filter fragments and lets the
 * helper map rows to ClaimHistoryEntry. InsertSlot picks three column expressions by provider and
 * formats each into both parts of its statement. UpdateSlot adds fragments only for the optional
 * ids that are supplied. Failures are rethrown as ApplicationException with the original exception
 * as the inner one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace DataAccess2
{
    class SlotRepository
    {

        /// <summary>
        /// The caller owns this connection; it is never opened or disposed here.
        /// </summary>
        private IDbConnection db;

        public SlotRepository(IDbConnection connection)
        {
            db = connection;
        }



        /// <summary>
        /// Выполняет получение записей в DebtorPersonPreviousName, для указанного noticeId
        /// </summary>
        public IEnumerable<ClaimHistoryEntry> GetSlots(Guid noticeId, IDbTransaction transaction)
        {
            // The select text is this class's select and from fragments plus NoticeJoinSql and
            // NoticeWhereSql, which RuleRepository and ScheduleRepository share.
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.SelectPreviousNameSql1());
            sqlString.Append(StringTable.SelectPreviousNameSql2());
            sqlString.Append(StringTable.PreviousNameFromSql());
            sqlString.Append(StringTable.NoticeJoinSql());
            sqlString.Append(StringTable.NoticeWhereSql());

            try
            {
                List<ClaimHistoryEntry> list = new List<ClaimHistoryEntry>();

                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    // The helper maps each row to a ClaimHistoryEntry, and its list replaces the
                    // one created above.
                    list = DBCommandsHelper.GetAllRowsToObjectList<ClaimHistoryEntry>(command);
                }

                return list;
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetPreviousNameError(), e);
            }
        }


        /// <summary>
        /// Выполняет вставку записи в DebtorPersonPreviousName
        /// </summary>
        public Guid InsertSlot(Guid physicalPersonId, Guid dbp_ID, Guid? arbitrId, IDbTransaction transaction)
        {
            // The id is generated here and returned once the command runs without throwing.
            Guid newGuid = Guid.NewGuid();

            // All three expressions come from one provider check made before the try block, so
            // errors here and in the formatting below are not wrapped.
            bool isAccess = DBCommandsHelper.IsMSAccess(db);
            string fromKO = isAccess ? StringTable.AccessKoIdColumn() : StringTable.KoIdColumn();
            string fromName = isAccess ? StringTable.AccessNameIdColumn() : StringTable.NameIdColumn();
            string fromPlace = isAccess ? StringTable.AccessPlaceIdColumn() : StringTable.PlaceIdColumn();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertPreviousNameSql1());
            // Placeholder order matters. Sql2 and Sql4 take fromPlace as {0} and fromKO as {1},
            // while Sql3 and Sql5 take fromName as {0}. Swapping the arguments in only one part
            // would make the two parts differ.
            sqlString.AppendFormat(StringTable.InsertPreviousNameSql2(), fromPlace, fromKO);
            sqlString.AppendFormat(StringTable.InsertPreviousNameSql3(), fromName);
            sqlString.Append(StringTable.InsertSelectSql());
            sqlString.AppendFormat(StringTable.InsertPreviousNameSql4(), fromPlace, fromKO);
            sqlString.AppendFormat(StringTable.InsertPreviousNameSql5(), fromName);
            sqlString.Append(StringTable.InsertPreviousNameSql6());
            sqlString.Append(StringTable.InsertPreviousNameSql7());


            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    // dbp_ID is bound under DebtorPersonRefParam. arbitrId goes through DbValue
                    // under PreviousNameRefParam because it may be null. physicalPersonId is bound
                    // under PreviousNameOwnerParam.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousNameIdParam(), DbType.Guid, newGuid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DebtorPersonRefParam(), DbType.Guid, dbp_ID);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousNameRefParam(), DbType.Guid, DBCommandsHelper.DbValue(arbitrId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousNameOwnerParam(), DbType.Guid, physicalPersonId);

                    command.ExecuteNonQuery();

                    return newGuid;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertPreviousNameError(), e);
            }
        }




        /// <summary>
        /// Выполняет обновление сведений о должнике как о физическом лице
        /// </summary>
        public void UpdateSlot
        (
            Guid physicalPersonId,
            Guid? dbp_ID,
            Guid? arbitrID,
            Guid dpp_ID,
            IDbTransaction transaction
        )
        {

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.Transaction = transaction;

                    StringBuilder sqlString = new StringBuilder();

                    // This follows the same construction as UpdateRule, with this table's own
                    // opening and closing fragments. physicalPersonId is always bound under
                    // UpdateIdParam, followed by the optional references and then the row id.
                    sqlString.Append(StringTable.UpdatePreviousNameSql());
                    sqlString.Append(StringTable.UpdateSetIdSql());
                    
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.UpdateIdParam(), DbType.Guid, physicalPersonId);

                    // dbp_ID and arbitrID each add their shared fragment and parameter only when
                    // non-null, so a null leaves that reference out of the statement rather than
                    // writing NULL. With both null, the text is just the opening fragments plus
                    // PreviousNameWhereIdSql.
                    if (dbp_ID != null)
                    {
                        sqlString.Append(StringTable.SetFirstRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FirstRefParam(), DbType.Guid, dbp_ID.Value);
                    }

                    if (arbitrID != null)
                    {
                        sqlString.Append(StringTable.SetSecondRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.SecondRefParam(), DbType.Guid, arbitrID.Value);
                    }

                    sqlString.Append(StringTable.PreviousNameWhereIdSql());
                    // dpp_ID picks the target row. It is bound after every optional parameter,
                    // matching its fragment's place at the end of the text.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousNameIdWhereParam(), DbType.Guid, dpp_ID);
                    command.CommandText = sqlString.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.UpdatePreviousNameError(), e);
            }
        }
    }
}
