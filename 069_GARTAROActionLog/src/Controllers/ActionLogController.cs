using log4net;
using System;
using System.Data;
using GARTARO.ActionLog.DAO;
using GARTARO.ActionLog.Models;

namespace GARTARO.ActionLog.Controllers
{
    public class ActionLogController
    {
        private static readonly ILog _logger = LogManager.GetLogger(typeof(ActionLogController));

        /// <summary>
        /// Метод создает запись в журнале действий пользователя
        /// </summary>
        /// <param name="conn">Подключение к базе данных</param>
        /// <param name="dbModel">Модель журнала действий пользователя</param>
        /// <returns>TRUE/FALSE</returns>
        public static bool CreateNewRecordInDB(IDbConnection conn, ActionLogDBModel dbModel)
        {
            // The DAO already logs and wraps its own failure, so an error is logged twice and
            // wrapped in two exceptions.
            try
            {
                var dao = new ActionLogDAO(conn);
                // No transaction is passed, so each call commits its own record independently.
                dao.Create(dbModel);
                // The method returns true or throws; it never returns false.
                return true;
            }
            catch (Exception ex)
            {
                _logger.Error("Произошла ошибка при добавлении записи в журнал действий пользователя", ex);
                throw new Exception("Произошла ошибка при добавлении записи в журнал действий пользователя", ex);
            }
        }

        /// <summary>
        /// Метод конструирует модель журнала действий пользователя
        /// </summary>
        /// <param name="manProcId">Идентификатор мануфактуры</param>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <param name="actionText">Текст действия</param>
        /// <param name="sectionText">Раздел в котором произошло действие</param>
        /// <param name="description">Описание</param>
        /// <param name="tableName">Имя таблицы</param>
        /// <param name="recordId">Идентификатор записи</param>
        /// <param name="logId">Идентификатор записи журнала действий пользователя</param>
        /// <param name="dateChange">Дата изменения</param>
        /// <param name="filePath">Имя файла (Например, имя "опорного" файла журнала присутствия)</param>
        /// <returns>Модуль записи в журнале действий</returns>
        public static ActionLogDBModel GetDbModel(Guid manProcId, Guid userId, string actionText, string sectionText, string description, string tableName, Guid recordId = new Guid(), Guid logId = new Guid(), DateTime dateChange = new DateTime(), string filePath = null)
        {
            // Guid.Empty and default DateTime act as "not supplied": an empty logId gets a fresh
            // Guid and a default date becomes the current local time. A recordId left at its
            // default is stored as Guid.Empty.
            return new ActionLogDBModel()
            {
                LogId = logId == new Guid() ? Guid.NewGuid() : logId,
                ChangeDate = dateChange == new DateTime() ? DateTime.Now : dateChange,
                ActionEvent = actionText,
                AuthorId = userId,
                ManProcId = manProcId,
                Description = description,
                SectionName = sectionText,
                RecordId = recordId,
                TableName = tableName,
                FilePath = filePath == null ? string.Empty : filePath
            };
        }
    }
}
