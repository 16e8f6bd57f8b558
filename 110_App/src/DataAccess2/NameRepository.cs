/*
 * Reads and writes one string value per id through a caller-owned connection and transaction,
 * wrapping failures in ApplicationException. GetNameById fetches a single column by id through a
 * command built by the helper. SaveName writes an XML string, using the same notice-id condition
 * fragment as the other repositories.
 */
using System;
using System.Text;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace DataAccess2
{
    /// <summary>
    /// Методы для работы с данными объекта котейнера
    /// </summary>
    class NameRepository
    {
        private IDbConnection db;


        public NameRepository(IDbConnection connection)
        {
            db = connection;
        }

        //Получение данных контейнера по ID объекта
        public string GetNameById(Guid id, IDbTransaction transaction)
        {
            try
            {
                // The helper builds the whole select from the table name, column list, key column
                // and id. Only the transaction is set here, before the using block takes over
                // disposal.
                IDbCommand command = DBCommandsHelper.GetByIdCommand(db, StringTable.ObjectContainerTable(), new string[] { StringTable.ObjectContainerValueColumn() }, StringTable.CachedString747(), id);
                command.Transaction = transaction;

                using (command)
                {
                    // ExecuteScalar<string> supplies the result; what comes back when no row
                    // matches depends on that helper.
                    return DBCommandsHelper.ExecuteScalar<string>(command);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.GetObjectContainerError(), e);
            }
        }


        //Вственая запись данных объекта
        public void SaveName(string xmlValue, Guid noticeId, IDbTransaction transaction)
        {

            StringBuilder sqlString = new StringBuilder();

            sqlString.Append(StringTable.InsertObjectContainerSql());
            sqlString.Append(StringTable.NoticeIdConditionSql());

            try
            {
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString.ToString();
                    command.Transaction = transaction;

                    // The value is bound as DbType.String. noticeId uses the LocalText649
                    // parameter name, the same one the other noticeId-filtered commands pair with
                    // NoticeIdConditionSql.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.ObjectContainerValueParam(), DbType.String, xmlValue);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.InsertObjectContainerError(), e);
            }
        }
    }
}
