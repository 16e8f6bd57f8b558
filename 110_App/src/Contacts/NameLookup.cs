using System;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace Contacts
{
    /// <summary>
    /// Методы для работы с данными арбитражных управляющих
    /// </summary>
    class NameLookup
    {

        /// <summary>
        /// Получение данных ид арбитр упраляющего по ид сообщения
        /// </summary>
        public static string FindName(IDbConnection db, IDbTransaction transaction, Guid id)
        {
            try
            {
                string resultId = string.Empty;

                // Returns the arbitr id as a string, read through ExecuteScalar for the row that
                // matches the message id.
                IDbCommand command = DBCommandsHelper.GetByIdCommand(db, StringTable.ArbitrTable(), new string[] { StringTable.ArbitrIdColumn() }, StringTable.MessageIdColumn(), id);

                command.Transaction = transaction;
                // The command is not disposed after it runs.
                resultId = DBCommandsHelper.ExecuteScalar<string>(command);

                return resultId;
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.FindArbitrError(), e);
            }
        }
    }
}
