/*
 * Exposes the list of roles by creating a RoleDao over the caller's connection on each call and
 * returning its GetRoles result unchanged. A failure is logged with the full exception and
 * rethrown as a new Exception whose message carries the original's text, without setting
 * InnerException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.Domain;
using AccountCreation;
using log4net;

namespace DebtorAccounts
{
    /// <summary>
    /// Класс для работы закладкой "Роли"
    /// </summary>
    internal class RoleService
    {
        /// <summary>
        /// Журналирование событий
        /// </summary>
        private static readonly ILog _logger = 
            LogManager.GetLogger(typeof(RoleService));

        /// <summary>
        /// Held but never opened or closed here; the caller keeps it usable for the service's
        /// lifetime.
        /// </summary>
        private readonly IDbConnection _connection;                // Объект подключения к бд

        internal RoleService(IDbConnection conn)
        {
            _connection = conn;
        }

        /// <summary>
        /// Получение всех ролей
        /// </summary>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<Role> GetAllRoles()
        {
            try
            {
                var roleDal = new RoleDao(_connection);
                return roleDal.GetRoles();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении всех видов уровней доступа\r\nСообщение об ошибке: {0}", ex);
                throw new Exception(string.Format("Ошибка при получении всех видов уровней доступа\r\nСообщение об ошибке: {0}", ex));
            }
        }
    }
}
