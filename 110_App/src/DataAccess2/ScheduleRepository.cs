/*
 * Reads, inserts and updates rows tied to a notice id and a person, over a caller-owned connection
 * and transaction. GetSchedules runs a joined select and lets the helper map rows to ClaimRouting.
 * InsertSchedule composes a long statement with two provider-dependent column expressions and
 * binds optional ids as possibly-null values. UpdateSchedule builds its text from up to five
 * optional ids. Any failure becomes an ApplicationException with the original exception as the
 * inner one.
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
    /// <summary>
    /// Методы для работы с данными сведения о должнике как о физическом лице
    /// </summary>
    class ScheduleRepository
    {
        /// <summary>
        /// The caller owns this connection; this class never opens or disposes it.
        /// </summary>
        private IDbConnection db;

        public ScheduleRepository(IDbConnection connection)
        {
            db = connection;
        }

        /// <summary>
        /// Выполняет получение записей в DebtorPerson, для указанного noticeId
        /// </summary>
        public IEnumerable<ClaimRouting> GetSchedules(Guid noticeId, IDbTransaction transaction)
        {
            // This uses the same join and filter fragments as RuleRepository.GetRules and
            // SlotRepository.GetSlots, with this class's own select and from fragments.
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.SelectDebtorPersonSql1());
            sqlString.Append(StringTable.SelectDebtorPersonSql2());
            sqlString.Append(StringTable.DebtorPersonFromSql());
            sqlString.Append(StringTable.NoticeJoinSql());
            sqlString.Append(StringTable.NoticeWhereSql());

            try
            {
                List<ClaimRouting> list = new List<ClaimRouting>();

                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);
                    // The helper maps each row to a ClaimRouting, and its list replaces the one
                    // created above.
                    list = DBCommandsHelper.GetAllRowsToObjectList<ClaimRouting>(command);
                }

                return list;

            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetDebtorPersonError(), e);                 
            }
        }


        /// <summary>
        /// Выполняет вставку записи в DebtorPerson
        /// </summary>
        public Guid InsertSchedule
        (
            Guid physicalPersonId,
            Guid bankruptMessageId,
            Guid noticeId,
            Guid? procedureId,
            Guid? arbitrId,
            Guid? placeId,
            IDbTransaction transaction
        )
        {
            Guid newGuid = Guid.NewGuid();

            // Both column expressions come from one provider check made outside the try block, so
            // a failure here or in the formatting below is not wrapped.
            bool isAccess = DBCommandsHelper.IsMSAccess(db);
            string arbitrWhereIn = isAccess ? StringTable.AccessKoIdColumn() : StringTable.KoIdColumn();
            string placeWhereIn = isAccess ? StringTable.AccessPlaceIdColumn() : StringTable.PlaceIdColumn();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertDebtorPersonSql1());
            sqlString.Append(StringTable.InsertDebtorPersonSql2());
            // Each expression is used twice, once on each side of InsertSelectSql. arbitrWhereIn
            // fills {0} in Sql3 and Sql9, and placeWhereIn fills {0} in Sql5 and Sql11. Changing
            // one side without the other would make the two parts disagree.
            sqlString.AppendFormat(StringTable.InsertDebtorPersonSql3(), arbitrWhereIn);
            sqlString.Append(StringTable.InsertDebtorPersonSql4());
            sqlString.AppendFormat(StringTable.InsertDebtorPersonSql5(), placeWhereIn);
            sqlString.Append(StringTable.InsertDebtorPersonSql6());
            sqlString.Append(StringTable.InsertDebtorPersonSql7());
            sqlString.Append(StringTable.InsertSelectSql());
            sqlString.Append(StringTable.InsertDebtorPersonSql8());
            sqlString.AppendFormat(StringTable.InsertDebtorPersonSql9(), arbitrWhereIn);
            sqlString.Append(StringTable.InsertDebtorPersonSql10());
            sqlString.AppendFormat(StringTable.InsertDebtorPersonSql11(), placeWhereIn);
            sqlString.Append(StringTable.InsertDebtorPersonSql12());
            sqlString.Append(StringTable.InsertDebtorPersonSql13());
            sqlString.Append(StringTable.InsertDebtorPersonSql14());
            sqlString.Append(StringTable.InsertDebtorPersonSql15());

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    // procedureId, arbitrId and placeId may be null and go through DbValue. The
                    // new id, bankruptMessageId and physicalPersonId are bound directly, with
                    // bankruptMessageId under the RecordIdParam name.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DebtorPersonIdParam(), DbType.Guid, newGuid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.RecordIdParam(), DbType.Guid, bankruptMessageId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ProcedureIdParam(), DbType.Guid, DBCommandsHelper.DbValue(procedureId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ArbitrIdParam(), DbType.Guid, DBCommandsHelper.DbValue(arbitrId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PlaceIdParam(), DbType.Guid, DBCommandsHelper.DbValue(placeId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PhysicalPersonIdParam(), DbType.Guid, physicalPersonId);

                    command.ExecuteNonQuery();
                    // The new id is returned once ExecuteNonQuery completes; the affected-row
                    // count is not checked.
                    return newGuid;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertDebtorPersonError(), e);    
            }
        }



        /// <summary>
        /// Выполняет обновление сведений о должнике как о физическом лице
        /// </summary>
        public void UpdateSchedule(
            Guid id,
            Guid? arbitrId,
            Guid? placeId,
            Guid? relativeId,
            Guid? agintId,
            Guid? procedureId,
            Guid noticeId,
            IDbTransaction transaction
            )
        {
            // The builder is declared before the try but filled inside it, so here text building
            // is covered by the wrapping, unlike in InsertSchedule.
            StringBuilder sqlString = new StringBuilder();
            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.Transaction = transaction;

                    sqlString.Append(StringTable.UpdateDebtorPersonSql());
                    sqlString.Append(StringTable.UpdateSetIdSql());

                    // id is bound on every call under UpdateIdParam, right after the two fixed
                    // opening fragments.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.UpdateIdParam(), DbType.Guid, id);

                    // Each non-null id appends its fragment and binds its parameter in one step,
                    // in the fixed order first to fifth. The Guid? is passed as is; boxing a
                    // non-null nullable yields a plain Guid, the same value that .Value gives
                    // elsewhere. Example: arbitrId and procedureId set, others null, gives
                    // UpdateDebtorPersonSql + UpdateSetIdSql + SetFirstRefSql + SetFifthRefSql +
                    // DebtorPersonWhereIdSql, with parameters UpdateIdParam, FirstRefParam,
                    // FifthRefParam and DebtorPersonRefParam.
                    if (arbitrId != null)
                    {
                        sqlString.Append(StringTable.SetFirstRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FirstRefParam(), DbType.Guid, arbitrId);
                    }

                    if (placeId != null)
                    {
                        sqlString.Append(StringTable.SetSecondRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.SecondRefParam(), DbType.Guid, placeId);
                    }

                    if (relativeId != null)
                    {
                        sqlString.Append(StringTable.SetThirdRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.ThirdRefParam(), DbType.Guid, relativeId);
                    }

                    if (agintId != null)
                    {
                        sqlString.Append(StringTable.SetFourthRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FourthRefParam(), DbType.Guid, agintId);
                    }

                    if (procedureId != null)
                    {
                        sqlString.Append(StringTable.SetFifthRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FifthRefParam(), DbType.Guid, procedureId);
                    }

                    // noticeId, not id, is bound for the closing fragment, under the
                    // DebtorPersonRefParam name that the RuleRepository and SlotRepository inserts
                    // also use.
                    sqlString.Append(StringTable.DebtorPersonWhereIdSql());
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DebtorPersonRefParam(), DbType.Guid, noticeId);

                    // The text is set only now, once every optional fragment has been decided.
                    command.CommandText = sqlString.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.UpdateDebtorPersonError(), e);
            }
        }
    }
}
