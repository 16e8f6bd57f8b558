/*
 * Reads and inserts rows tied to a message id over a caller-owned connection, with an optional
 * transaction that defaults to null. GetReferenceIds returns the first column of each matching row
 * as a GUID. InsertReference builds a long statement from StringTable fragments, choosing one
 * fragment by provider in two places, and returns the id it generated. Failures are rethrown as
 * ApplicationException with the original exception as the inner one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace Contacts
{
    /// <summary>
    /// Методы для работы с данными контактов связанных лиц
    /// </summary>
    class ReferenceRepository
    {
        /// <summary>
        /// The caller owns this connection; it is never opened, closed or disposed here.
        /// </summary>
        private IDbConnection db;

        public ReferenceRepository(IDbConnection connection)
        {
            db = connection;
        }


        /// <summary>
        /// Получение записей в RelatedPersonsContacts
        /// </summary>  
        public List<Guid> GetReferenceIds(Guid noticeId, IDbTransaction transaction = null)
        {
            // Rows are added in reader order, and no rows gives an empty list. Column 0 of every
            // row must be a non-null GUID; otherwise GetGuid throws and the whole call fails.
            List<Guid> list = new List<Guid>();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.SelectContactsSql());
            sqlString.Append(StringTable.ContactsMessageConditionSql());

            try
            {
                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    // With the default null transaction, the command runs on db without an
                    // explicit transaction.
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ContactsMessageIdParam(), DbType.Guid, noticeId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            list.Add(reader.GetGuid(0));
                        }
                    }
                    // The return sits inside the using block: the reader is already closed, and
                    // the command is disposed as the method returns.
                    return list;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetContactsError(), e);
            }
        }



        /// <summary>
        /// Выполняет вставку записи в RelatedPersonsContacts
        /// </summary>
        public Guid InsertReference(Guid newContactID, Guid bankruptMessageId, Guid? ContactsID, IDbTransaction transaction = null)
        {
            // The id is generated client-side and returned once the command runs; the affected-row
            // count is not checked.
            Guid newGuid = Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertContactsSql1());
            sqlString.Append(StringTable.InsertContactsSql2());
            sqlString.Append(StringTable.ContactsSourceSql());

            // The same provider test is made twice, once after each copy of ContactsSourceSql, so
            // both parts of the statement get the matching id fragment. A change to one branch
            // must be mirrored in the other.
            if (DBCommandsHelper.IsMSAccess(db))
            {                
                sqlString.Append(StringTable.AccessContactsIdSql());
            }
            else
            {                
                sqlString.Append(StringTable.ContactsIdSql());
            }

            sqlString.Append(StringTable.InsertContactsSql3());
            // The four join fragments are appended in the same order around both copies of the
            // source fragment.
            sqlString.Append(StringTable.ContactsJoinSql1());
            sqlString.Append(StringTable.ContactsJoinSql2());
            sqlString.Append(StringTable.ContactsJoinSql3());
            sqlString.Append(StringTable.ContactsJoinSql4());
            sqlString.Append(StringTable.InsertContactsSql4());
            sqlString.Append(StringTable.InsertSelectSql());
            sqlString.Append(StringTable.InsertContactsSql5());
            sqlString.Append(StringTable.ContactsSourceSql());

            if (DBCommandsHelper.IsMSAccess(db))
            {
                sqlString.Append(StringTable.AccessContactsIdSql());
            }
            else
            {
                sqlString.Append(StringTable.ContactsIdSql());
            }

            sqlString.Append(StringTable.InsertContactsSql6());
            sqlString.Append(StringTable.ContactsJoinSql1());
            sqlString.Append(StringTable.ContactsJoinSql2());
            sqlString.Append(StringTable.ContactsJoinSql3());
            sqlString.Append(StringTable.ContactsJoinSql4());
            sqlString.Append(StringTable.InsertContactsSql7());
            sqlString.Append(StringTable.InsertContactsSql8());
            sqlString.Append(StringTable.InsertContactsSql9());

            // Only command creation and execution are inside the try, so a failure while building
            // the text above is not wrapped.
            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;


                    DBCommandsHelper.AddParameterWithValue(command, StringTable.NewRecordIdParam(), DbType.Guid, newGuid);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.MessageIdParam(), DbType.Guid, bankruptMessageId);
                    // ContactsID is the only nullable input and passes through
                    // DBCommandsHelper.DbValue before binding; the other three GUIDs are bound
                    // directly.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ContactsIdParam(), DbType.Guid, DBCommandsHelper.DbValue(ContactsID));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LinkedObjectIdParam(), DbType.Guid, newContactID);


                    command.ExecuteNonQuery();
                    return newGuid;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertContactsError(), e);
            }
        }

    }

}
