/*
 * Reads one debtor's name as a string through a static method. The method takes its connection and
 * transaction on each call, so it holds no instance state.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class DeptorDAO
    {
        /// <summary>
        /// Получить наименование должника
        /// </summary>
        /// <param name="conn">Подключение к бд</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <param name="deptorId">Идентификатор должника</param>
        /// <returns>Наименование должника</returns>
        public static string GetDeptorName(IDbConnection conn, IDbTransaction tr, Guid deptorId)
        {
            try
            {
                // GetByIdCommand gets the table Deptor, the single column name and the key
                // deptor_id. The caller's transaction is attached before execution, so the read
                // sees uncommitted changes made earlier in it.
                IDbCommand command = DBCommandsHelper.GetByIdCommand(conn, "Deptor", new string[] { "name" }, "deptor_id", deptorId);
                command.Transaction = tr;
                return DBCommandsHelper.ExecuteScalar<string>(command);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении наименования должника.", ex);
            }
        }
    }   
}
