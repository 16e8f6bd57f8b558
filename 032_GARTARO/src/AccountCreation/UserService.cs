/*
 * Wraps user data access behind one database connection supplied by the caller. Each method builds
 * a fresh UserDao, plus a ProjectGroupUserRoleDao where roles are involved, over that shared
 * connection, calls it, and turns any failure into a logged, rewrapped Exception. Reads run
 * without an explicit transaction. Create, update and delete open a ReadCommitted transaction on
 * the connection, pass it to every write, and commit or roll back as a unit. Lookups by login or
 * id treat a missing user as an error rather than returning null. BeginTransaction is called on
 * the connection without opening it first, so it has to be open already.
 */
using System;
using GARTARO.Domain;
using DataAccess;
using DebtorAccounts;
using log4net;
using System.Data;
using System.Collections.Generic;

namespace AccountCreation
{
    /// <summary>
    /// Класс для работы с пользователем
    /// </summary>
    internal class UserService
    {
        /// <summary>
        /// Журналирование событий
        /// </summary>
        private static readonly ILog _logger = 
            LogManager.GetLogger(typeof(UserService));

        /// <summary>
        /// Shared by every DAO this class creates; the class never opens, closes or disposes it, so
        /// its lifetime belongs to the caller.
        /// </summary>
        private readonly IDbConnection _connection;          // Объект подключения к бд

        internal UserService(IDbConnection connection)
        {
            // Stored as given with no null check, so a null connection fails only when a method
            // first uses it.
            _connection = connection;
        }

        /// <summary>
        /// Получение пользователя по его логину
        /// </summary>
        /// <param name="login">Логин пользователя</param>
        /// <returns>Данные пользователя</returns>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal User GetUserByLogin(string login)
        {
            // This check sits before the try block, so a null or empty login escapes as
            // ArgumentNullException without being logged or rewrapped.
            if (string.IsNullOrEmpty(login))
            {
                throw new ArgumentNullException("Не указано имя пользователя");
            }

            try
            {
                var userService = 
                    new UserDao(_connection);
                var user = userService.GetUserByLogin(login);
                // A missing user is turned into an exception inside the try, and the catch below
                // logs and rewraps it, so callers never receive null but always a plain Exception.
                if (user == null)
                {
                    throw new Exception($"Пользователь {login} не найден");
                }

                return user;
            }
            catch (Exception ex)
            {
                // The log gets only ex.Message, while the rethrown exception formats ex itself
                // into its message, which yields the full exception text including the stack
                // trace. The original is not attached as InnerException, so the cause is readable
                // only from the message.
                _logger.ErrorFormat("Ошибка при получении пользователя по его логину: {0}\r\nСообщение об ошибке: {1}", login, ex.Message);
                throw new Exception(string.Format("Ошибка при получении пользователя по его логину: {0}\r\nСообщение об ошибке: {1}", login, ex));
            }
        }

        /// <summary>
        /// Получение пользователя по его идентификактору
        /// </summary>
        /// <param name="id">Идентификатор пользователя в ассистенте</param>
        /// <returns></returns>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal User GetUserById(Guid id)
        {
            // Guid.Empty is rejected before the try, so it surfaces as ArgumentNullException
            // rather than the wrapped Exception.
            if (id == Guid.Empty)
            {
                throw new ArgumentNullException("Не указан идентификтор");
            }

            try
            {
                var userService = new UserDao(_connection);
                var user = userService.GetUserById(id);
                if (user == null)
                {
                    throw new Exception($"Пользователь {id} не найден");
                }

                // Unlike GetUserByLogin, this lookup also fills UserRoles.
                // ProjectGroupService.GetAvailableProjectGroups reads that property when filtering
                // groups by the user's roles.
                var userRoleService = new ProjectGroupUserRoleDao(_connection);
                user.UserRoles = userRoleService.GetUserRoles(id);
                return user;
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении данных пользователя по его идентификатору\r\nСообщение об ошибке: {0}", ex.Message);
                throw new Exception(string.Format("Ошибка при получении данных пользователя по его идентификатору\r\nСообщение об ошибке: {0}", ex));
            }
        }

        /// <summary>
        /// Получение всех пользователей
        /// </summary>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<User> GetAllUsers()
        {
            try
            {
                var userService = new UserDao(_connection);
                return userService.GetTopLevelUsers();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении всех пользователей\r\nСообщение об ошибке: {0}", ex.Message);
                throw new Exception(string.Format("Ошибка при получении всех пользователей\r\nСообщение об ошибке: {0}", ex));
            }
        }

        /// <summary>
        /// Получение всех пользователей связанных с арбитражным управляющим
        /// </summary>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<User> GetUsersByArbitrationManager(Guid managerId)
        {
            try
            {
                var userService = new UserDao(_connection);
                // There is no Guid.Empty check here, unlike GetUserById; the id goes straight to
                // the DAO.
                return userService.GetUsersByManager(managerId);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении всех пользователей связанных с арбитражным управляющим\r\nСообщение об ошибке: {0}", ex.Message);
                throw new Exception(string.Format("Ошибка при получении всех пользователей связанных с арбитражным управляющим\r\nСообщение об ошибке: {0}", ex));
            }
        }

        /// <summary>
        /// Создание нового пользователя
        /// </summary>
        /// <param name="user">Данные пользователя</param>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal int CreateUser(User user)
        {

            // The transaction starts before the try, so if BeginTransaction itself throws, nothing
            // is rolled back and the error reaches the caller unlogged and unwrapped.
            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserDao(_connection);
                var userRoleDal = new ProjectGroupUserRoleDao((_connection));

                // The id returned by the user insert links the role rows to the new user. Both
                // inserts share tr, so a failure while inserting roles also undoes the user row.
                var userId = userDal.InsertUser(user, tr);

                userRoleDal.InsertUserRoles(userId, user.UserRoles, tr);

                tr.Commit();

                // Returns the constant 1 on success rather than userId; every failure throws
                // instead, so the value only signals that both inserts were committed.
                return 1;
            }
            catch (Exception ex)
            {
                // Rollback undoes whichever of the two inserts had already run before the failure.
                tr.Rollback();
                _logger.ErrorFormat("Ошибка при создании пользователя\r\nСообщение об ошибке: {0}", ex.Message);
                throw new Exception(string.Format("Ошибка при создании пользователя\r\nСообщение об ошибке: {0}", ex));
            }
        }


        /// <summary>
        /// Обновление профиля пользователя
        /// </summary>
        /// <param name="user">Данные пользователя</param>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal void UpdateUserProfile(User user)
        {
            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserDao(_connection);
                // Only the user row is written; the roles in user.UserRoles are not touched by
                // this method.
                userDal.UpdateUser(user, tr);

                tr.Commit();
            }
            catch (Exception ex)
            {
                if (tr != null)
                {
                    tr.Rollback();
                }
                _logger.ErrorFormat("Ошибка при обновлении профиля пользователя:{0}\r\nСообщение об ошибке: {1}", user.Login, ex.Message);
                throw new Exception(string.Format("Ошибка при обновлении профиля пользователя:{0}\r\nСообщение об ошибке: {1}", user.Login, ex));
            }
        }

        /// <summary>
        /// Обновление пользователя
        /// </summary>
        /// <param name="user">Данные пользователя</param>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal void UpdateUserData(User user)
        {
            // Performs the same UpdateUser call, in its own transaction, as UpdateUserProfile; the
            // two differ only in their log and exception text.
            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserDao(_connection);
                userDal.UpdateUser(user, tr);

                tr.Commit();
            }
            catch (Exception ex)
            {
                if (tr != null)
                {
                    tr.Rollback();
                }
                _logger.ErrorFormat("Ошибка при обновлении данных пользователя:{0}\r\nСообщение об ошибке: {1}", user.Login, ex.Message);
                throw new Exception(string.Format("Ошибка при создании пользователя\r\nСообщение об ошибке: {0}", ex));
            }
        }

        /// <summary>
        /// Удаление указанного пользователя
        /// </summary>
        /// <param name="user">Данные пользователя</param>
        /// <exception cref="Exception">Ошибка работы со списком пользователей</exception>
        internal void DeleteUser(User user)
        {
            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserDao(_connection);

                var userRoleDal = new ProjectGroupUserRoleDao((_connection));
                // Role rows for the user are deleted before the user row, inside the same
                // transaction, so on failure neither deletion persists.
                userRoleDal.DeleteRolesByUser(user.Id, tr);

                userDal.DeleteUser(user.Id, tr);
                tr.Commit();
            }
            catch (Exception ex)
            {
                tr.Rollback();
                _logger.ErrorFormat("Ошибка при удалении пользователя\r\nСообщение об ошибке: {0}", ex.Message);
                throw new Exception(string.Format("Ошибка при удалении пользователя\r\nСообщение об ошибке: {0}", ex));
            }
        }
    }
}
