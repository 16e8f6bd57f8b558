using System;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace Contacts
{
    /// <summary>
    /// Методы для работы с данными адреса должника как о физического лица
    /// </summary>
    class LinkDeleter
    {
        private IDbConnection db;


        public LinkDeleter(IDbConnection connection)
        {
            db = connection;
        }





        /// <summary>
        /// Выполняет удаление записей для указанного noticeId
        /// </summary>
        public void DeleteLinks(Guid noticeId, IDbTransaction transaction)
        {
            string sqlString = StringTable.DeleteLinksSql();

            try
            {
                //Устанавливаем соединение.
                using (IDbCommand command = db.CreateCommand())
                {
                    command.CommandText = sqlString;
                    command.Transaction = transaction;
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, noticeId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException(StringTable.DeleteLinksError(), e); 
            }
        }
    }
}
