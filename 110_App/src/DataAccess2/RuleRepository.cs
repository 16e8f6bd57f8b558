/*
 * Reads, inserts and updates rows tied to a notice id and person ids, using a caller-owned
 * connection and transaction for each command. GetRules maps five positional columns into
 * ClaimProcessLink objects. InsertRule composes a statement whose column expression depends on the
 * provider. UpdateRule builds its update text from whichever optional ids are supplied. Each
 * method wraps errors in ApplicationException, with the original exception as the inner one.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace DataAccess2
{
    class RuleRepository
    {
        /// <summary>
        /// The caller owns this connection; it is never opened or disposed here.
        /// </summary>
        private IDbConnection db;

        public RuleRepository(IDbConnection connection)
        {
            db = connection;
        }


        /// <summary>
        /// Выполняет получение записей в DebtorPersonPreviousAddress, для указанного noticeId
        /// </summary>
        public IEnumerable<ClaimProcessLink> GetRules(Guid noticeId, IDbTransaction transaction)
        {
            // The select text is five fragments joined in order. NoticeJoinSql and NoticeWhereSql
            // are shared with ScheduleRepository and SlotRepository, so editing them changes those
            // queries too.
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.SelectPreviousAddressSql1());
            sqlString.Append(StringTable.SelectPreviousAddressSql2());
            sqlString.Append(StringTable.PreviousAddressFromSql());
            sqlString.Append(StringTable.NoticeJoinSql());
            sqlString.Append(StringTable.NoticeWhereSql());

            try
            {
                List<ClaimProcessLink> list = new List<ClaimProcessLink>();

                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClaimProcessLink dppa = new ClaimProcessLink();

                            // Positions 0 to 2 must be non-null GUIDs. A NULL there makes GetGuid
                            // throw, so the whole call fails with the wrapped exception instead of
                            // skipping the row.
                            dppa.ProcessId(reader.GetGuid(0));
                            dppa.ParentProcessId(reader.GetGuid(1));
                            dppa.RootProcessId(reader.GetGuid(2));

                            {
                                // Positions 3 and 4 are optional; when one is NULL its setter is
                                // skipped and the property keeps its default. The surrounding
                                // braces only form scopes.
                                if (!reader.IsDBNull(3))
                                {
                                    dppa.PreviousLinkId(new Guid?(reader.GetGuid(3)));
                                }
                            }
                            {
                                if (!reader.IsDBNull(4))
                                {
                                    dppa.NextLinkId(new Guid?(reader.GetGuid(4)));
                                }
                            }

                            list.Add(dppa);
                        }
                    }

                }

                // When no rows match, the list comes back empty.
                return list;
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetPreviousAddressError(), e);
            }
        }



        /// <summary>
        /// Выполняет вставку записи в DebtorPersonPreviousAddress
        /// </summary>
        public Guid InsertRule(Guid adid, Guid physicalPersonId, IDbTransaction transaction)
        {
            Guid newGuid = Guid.NewGuid();
            // The provider check and the formatting below run before the try block, so errors
            // there are not wrapped in ApplicationException.
            string fromKO = DBCommandsHelper.IsMSAccess(db) ? StringTable.AccessKoIdColumn() : StringTable.KoIdColumn();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertPreviousAddressSql1());
            // The same fromKO value fills {0} in both InsertPreviousAddressSql2 and
            // InsertPreviousAddressSql3, so the parts on either side of InsertSelectSql use one
            // column expression.
            sqlString.AppendFormat(StringTable.InsertPreviousAddressSql2(), fromKO);
            sqlString.Append(StringTable.InsertSelectSql());
            sqlString.AppendFormat(StringTable.InsertPreviousAddressSql3(), fromKO);
            sqlString.Append(StringTable.InsertPreviousAddressSql4());
            sqlString.Append(StringTable.InsertPreviousAddressSql5());

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    // Here physicalPersonId is bound under DebtorPersonRefParam and adid under
                    // AddressIdParam. The method takes adid first, but it is bound last.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousAddressIdParam(), DbType.Guid, newGuid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.DebtorPersonRefParam(), DbType.Guid, physicalPersonId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.AddressIdParam(), DbType.Guid, adid);

                    command.ExecuteNonQuery();
                    return newGuid;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertPreviousAddressError(), e);
            }
        }


        /// <summary>
        /// Выполняет обновление сведений о должнике как о физическом лице
        /// </summary>
        public void UpdateRule
        (
            Guid physicalPersonId,
            Guid? adid,
            Guid? arbitrID,
            Guid dppa_ID,
            IDbTransaction transaction
        )
        {
            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.Transaction = transaction;

                    StringBuilder sqlString = new StringBuilder();

                    // The text opens with UpdatePreviousAddressSql and UpdateSetIdSql, and
                    // physicalPersonId is always bound under UpdateIdParam.
                    sqlString.Append(StringTable.UpdatePreviousAddressSql());
                    sqlString.Append(StringTable.UpdateSetIdSql());
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.UpdateIdParam(), DbType.Guid, physicalPersonId);

                    // adid and arbitrID reuse the first and second reference fragments and
                    // parameter names that the update methods of LinkRepository, SlotRepository
                    // and ScheduleRepository also use. Each adds its fragment and parameter
                    // together. Example: adid null and arbitrID set gives the opening fragments +
                    // SetSecondRefSql + PreviousAddressWhereIdSql, with parameters UpdateIdParam,
                    // SecondRefParam and PreviousAddressIdWhereParam.
                    if (adid != null)
                    {
                        sqlString.Append(StringTable.SetFirstRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FirstRefParam(), DbType.Guid, adid.Value);
                    }

                    if (arbitrID != null)
                    {
                        sqlString.Append(StringTable.SetSecondRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.SecondRefParam(), DbType.Guid, arbitrID.Value);
                    }
                    sqlString.Append(StringTable.PreviousAddressWhereIdSql());
                    // dppa_ID selects the row to update and is bound last, matching the fragment
                    // appended just above.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.PreviousAddressIdWhereParam(), DbType.Guid, dppa_ID);
                    command.CommandText = sqlString.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.UpdatePreviousAddressError(), e);
            }
        }
    }
}
