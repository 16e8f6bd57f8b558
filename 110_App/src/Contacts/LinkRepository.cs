/*
 * Reads, inserts and updates link rows keyed by GUIDs over a connection supplied by the caller,
 * and every command is enlisted in the transaction the caller passes. Each method assembles its
 * SQL text from StringTable fragments, binds values through DBCommandsHelper and runs one command.
 * Any failure is rethrown as an ApplicationException carrying a StringTable message, with the
 * original exception as the inner one. GetLinks turns rows into ClaimAssignment objects, while
 * InsertLink and UpdateLink write by id. No state is kept between calls except the connection.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;
using DataAccess2;

namespace Contacts
{
    /// <summary>
    /// Методы для работы со связями сообщения с арбитражными управляющими
    /// </summary>
    class LinkRepository
    {
        /// <summary>
        /// The constructor supplies this connection; this class never opens, closes or disposes it,
        /// so the caller must keep it usable for as long as the repository is used.
        /// </summary>
        private IDbConnection db;

        public LinkRepository(IDbConnection connection)
        {
            db = connection;
        }


        /// <summary>
        /// Выполняет получение связей для указанного noticeId
        /// </summary>
        public IEnumerable<ClaimAssignment> GetLinks(Guid noticeId, IDbTransaction transaction)
        {
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.SelectLinksSql());
            sqlString.Append(StringTable.NoticeIdConditionSql());

            try
            {
                // The list is filled completely before the reader and command are disposed, so
                // callers get a finished collection; when no rows match it comes back empty, not
                // null.
                List<ClaimAssignment> list = new List<ClaimAssignment>();

                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClaimAssignment link = new ClaimAssignment();

                            // Columns are read by position, so the select text must return the two
                            // required GUIDs at positions 0 and 1. A NULL in either makes GetGuid
                            // throw, and the whole call then fails with the wrapped
                            // ApplicationException.
                            link.AssignmentId(reader.GetGuid(0));
                            link.ClaimId(reader.GetGuid(1));

                            // Positions 2 and 3 may be NULL; in that case the setter is not called
                            // and the object keeps its default.
                            if (!reader.IsDBNull(2))
                            {
                                link.ReassignedToId(new Guid?(reader.GetGuid(2)));
                            }

                            if (!reader.IsDBNull(3))
                            {
                                link.PreviousAssignmentId(new Guid?(reader.GetGuid(3)));
                            }

                            list.Add(link);
                        }
                    }
                }

                return list;
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetLinksError(), e);
            }
        }


        /// <summary>
        /// Выполняет вставку связи
        /// </summary>
        public Guid InsertLink(Guid targetId, Guid bankruptMessageId, IDbTransaction transaction)
        {
            // The id is generated here rather than by the database and is bound as a parameter, so
            // the caller learns the new key without a second query.
            Guid newGuid = Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();

            // The provider check picks both column expressions once. Both copies of
            // InsertLinkSourceSql below get the same pair, so the parts of the statement on either
            // side of InsertSelectSql stay consistent.
            bool isAccess = DBCommandsHelper.IsMSAccess(db);
            string fromKO = isAccess ? StringTable.AccessKoIdColumn() : StringTable.KoIdColumn();
            string fromArbitr = isAccess ? StringTable.AccessArbitrIdColumn() : StringTable.ArbitrIdColumn();

            sqlString.Append(StringTable.InsertLinkSql1());
            sqlString.Append(StringTable.InsertLinkSql2());
            // AppendFormat fills {0} with the KO expression and {1} with the arbitr expression.
            // This runs before the try block, so a fragment with stray braces throws
            // FormatException without being wrapped.
            sqlString.AppendFormat(StringTable.InsertLinkSourceSql(), fromKO, fromArbitr);
            sqlString.Append(StringTable.InsertLinkSql3());
            sqlString.Append(StringTable.InsertLinkJoinSql());
            sqlString.Append(StringTable.InsertLinkSql4());
            sqlString.Append(StringTable.InsertSelectSql());
            sqlString.Append(StringTable.InsertLinkSql5());
            sqlString.AppendFormat(StringTable.InsertLinkSourceSql(), fromKO, fromArbitr);
            sqlString.Append(StringTable.InsertLinkSql6());
            sqlString.Append(StringTable.InsertLinkJoinSql());
            sqlString.Append(StringTable.InsertLinkSql7());
            sqlString.Append(StringTable.InsertLinkSql8());
            sqlString.Append(StringTable.InsertLinkSql9());

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.RecordIdParam(), DbType.Guid, newGuid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.MessageIdParam(), DbType.Guid, bankruptMessageId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LinkTargetIdParam(), DbType.Guid, targetId);

                    // The affected-row count is not read; returning newGuid only means the command
                    // completed without an exception.
                    command.ExecuteNonQuery();
                }

                return newGuid;
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertLinkError(), e);
            }
        }


        /// <summary>
        /// Выполняет обновление связи
        /// </summary>
        public void UpdateLink
        (
            Guid id,
            Guid? firstRefId,
            Guid? secondRefId,
            Guid linkId,
            IDbTransaction transaction
        )
        {
            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.Transaction = transaction;

                    // The statement grows with the arguments: each non-null reference appends its
                    // fragment and binds its parameter in the same step, so text and parameters
                    // stay in step. Example: firstRefId set and secondRefId null gives
                    // UpdateLinkSql + SetFirstRefSql + LinkWhereIdSql, with parameters
                    // UpdateIdParam, FirstRefParam and LinkIdWhereParam.
                    StringBuilder sqlString = new StringBuilder();

                    sqlString.Append(StringTable.UpdateLinkSql());
                    // id is bound on every call, whichever optional fragments follow.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.UpdateIdParam(), DbType.Guid, id);

                    // A null argument adds neither fragment nor parameter, so this method has no
                    // way to write NULL into either reference.
                    if (firstRefId != null)
                    {
                        sqlString.Append(StringTable.SetFirstRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.FirstRefParam(), DbType.Guid, firstRefId.Value);
                    }

                    if (secondRefId != null)
                    {
                        sqlString.Append(StringTable.SetSecondRefSql());
                        DBCommandsHelper.AddParameterWithValue(command, StringTable.SecondRefParam(), DbType.Guid, secondRefId.Value);
                    }

                    sqlString.Append(StringTable.LinkWhereIdSql());
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LinkIdWhereParam(), DbType.Guid, linkId);
                    // CommandText is assigned only after all fragments are appended, because the
                    // text depends on which branches ran.
                    command.CommandText = sqlString.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.UpdateLinkError(), e);
            }
        }
    }
}
