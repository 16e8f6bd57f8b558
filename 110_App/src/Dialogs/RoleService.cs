using System;
using System.Collections.Generic;
using App.Membership.Dao;
using log4net;
using GARTARO.Domain;
using System.Data;

namespace Dialogs
{
    /// <summary>
    /// Класс слоя BLL для работы с ролями
    /// </summary>
    internal class RoleService
    {
        private static readonly ILog post = LogManager.GetLogger(typeof(RoleService));

        /// <summary>
        /// Подключение к БД
        /// </summary>
        private readonly IDbConnection _connection;

        internal RoleService(IDbConnection connection)
        {
            this._connection = connection;
        }

        /// <summary>
        /// Получает список ролей из БД
        /// </summary>
        /// <returns>Вовращает список ролей</returns>
        internal IList<Role> GetAllRoles()
        {
            try
            {
                var roleDal = new RoleRepository(_connection);
                return roleDal.GetRoles();
            }
            catch (Exception exc)
            {
                post.Error("[Ошибка при получении ролей.]", exc);
                // exc is passed to the log, and the new exception carries it as the inner
                // exception.
                throw new Exception("[Ошибка при получении ролей.]", exc);
            }
        }
    }
}
