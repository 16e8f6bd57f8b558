/*
 * Lists and inserts records linked to a notice id over a caller-owned connection and transaction.
 * GetAllRecords lets DBCommandsHelper map each row to an AttachmentFile. InsertRecord writes one
 * AttachmentFile under a freshly generated id. Both methods rethrow any failure as
 * ApplicationException with the original exception as the inner one.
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
    /// Методы для работы с обобщеными сведениями объекта
    /// </summary>
    class RecordRepository2
    {
        /// <summary>
        /// The caller owns this connection; this class never opens or disposes it.
        /// </summary>
        private IDbConnection db;


        public RecordRepository2(IDbConnection connection)
        {
            db = connection;
        }

        /// <summary>
        /// Выполняет получение записей в ObjectGenerics, для указанного noticeId
        /// </summary>
        public List<AttachmentFile> GetAllRecords(Guid noticeId, IDbTransaction transaction)
        {
            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.SelectObjectGenericsSql());
            sqlString.Append(StringTable.NoticeIdConditionSql());

            try
            {
                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    // noticeId is bound under the parameter name that NoticeIdConditionSql is
                    // paired with throughout these repositories.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    // Mapping rows to objects is left entirely to the helper, and its list is
                    // returned as is.
                    return DBCommandsHelper.GetAllRowsToObjectList<AttachmentFile>(command);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetObjectGenericsError(), e);
            }
        }


        /// <summary>
        /// Выполняет вставку записи в ObjectGenerics
        /// </summary>
        public Guid InsertRecord(AttachmentFile item, Guid noticeId, IDbTransaction transaction)
        {
            // The id is created before the command and returned only if ExecuteNonQuery does not
            // throw.
            Guid newGuid = Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertObjectGenericsSql1());
            sqlString.Append(StringTable.InsertObjectGenericsSql2());
            sqlString.Append(StringTable.InsertObjectGenericsSql3());
            sqlString.Append(StringTable.InsertObjectGenericsSql4());
            sqlString.Append(StringTable.InsertObjectGenericsSql5());
            sqlString.Append(StringTable.InsertObjectGenericsSql6());

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithValue(command, StringTable.NewRecordIdParam(), DbType.Guid, newGuid);
                    // item is dereferenced inside the try block, so a null item raises
                    // NullReferenceException, which reaches the caller wrapped in
                    // ApplicationException. item.Id is bound as the linked object id, separate
                    // from the new record id.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.FilePathParam(), DbType.String, item.FilePath);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.MessageIdParam(), DbType.Guid, noticeId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LinkedObjectIdParam(), DbType.Guid, item.Id);

                    command.ExecuteNonQuery();
                    return newGuid;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertObjectGenericsError(), e);
            }
        }
    }
}
