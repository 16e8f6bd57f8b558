/*
 * Business-layer operations on users over UserRepository and ProjectGroupUserRoleRepository, each
 * created per call on the connection given to the constructor. The single-user lookups reject
 * empty input up front and treat a missing user as an error, so they never return null. Writes run
 * inside a ReadCommitted transaction begun on that connection, committed after the last step and
 * rolled back on failure. Failures inside the try blocks are logged and rethrown as a plain
 * Exception.
 */
using System;
using System.Collections.Generic;
using App.Membership.Dao;
using log4net;
using GARTARO.Domain;
using System.Data;

namespace Dialogs
{
    /// <summary>
    /// Класс слоя BLL для работы с пользователями
    /// </summary>
    internal class UserService
    {
        private static readonly ILog post = LogManager.GetLogger(typeof(UserService));

        /// <summary>
        /// Подключение к БД
        /// </summary>
        private readonly IDbConnection _connection;

        internal UserService(IDbConnection connection)
        {
            this._connection = connection;
        }

        /// <summary>
        /// Получает пользователя из БД по логину
        /// </summary>
        /// <param name="login">Логин пользователя</param>
        /// <returns>Возвращает модель пользователя</returns>
        internal User GetUserByLogin(string login)
        {
            // Checked before the try, so a null or empty login reaches the caller as
            // ArgumentNullException without being logged or wrapped.
            if (string.IsNullOrEmpty(login))
            {
                throw new ArgumentNullException("[Логин пользователя не может быть null.]");
            }

            try
            {
                var userDal = new UserRepository(_connection);
                var user = userDal.GetUserByLogin(login);
                // A missing user is thrown inside the try, so the catch below logs it and rethrows
                // it wrapped; callers never get null.
                if (user == null)
                {
                    throw new Exception(string.Format("[Пользователь c логином: [{0}] не найден.]", login));
                }
                return user;
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении пользователя по его логину [{0}]. Ошибка: [{1}]]", login, exc.Message);
                throw new Exception(string.Format("[Ошибка при получении пользователя по его логину [{0}]. Ошибка: [{1}]]", login, exc));
            }
        }

        /// <summary>
        /// Получает пользователя по id из БД
        /// </summary>
        /// <param name="userId">id пользователя</param>
        /// <returns>Возвращает модель пользователя</returns>
        internal User GetUserWithRoles(Guid userId)
        {
            // Guid.Empty is rejected the same way, before the try.
            if (userId == Guid.Empty)
            {
                throw new ArgumentNullException("[Логин пользователя не может быть null.]");
            }

            try
            {
                var userDal = new UserRepository(_connection);
                var user = userDal.GetUserById(userId);
                if (user == null)
                {
                    throw new Exception(string.Format("[Пользователь c логином: [{0}] не найден.]", userId));
                }
                // Roles are loaded only after the user row is found and are attached to UserRoles,
                // which ProjectGroupService.GetGroupsForUser reads.
                var uprDal = new ProjectGroupUserRoleRepository(_connection);
                user.UserRoles = uprDal.GetUserRolesByUser(userId);
                return user;

            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении пользователя по id.]", exc.Message);
                throw new Exception(string.Format("[Ошибка при получении пользователя по id.]", exc));
            }
        }

        /// <summary>
        /// Получает список пользователей из БД
        /// </summary>
        /// <returns>Вовращает список пользователей <list type="User"></returns>
        internal IList<User> GetAllUsers()
        {
            try
            {
                var userDal = new UserRepository(_connection);
                return userDal.GetAllUsers();
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении списка пользователей.]", exc.Message);
                throw new Exception(string.Format("[Ошибка при получении списка пользователей.]", exc));
            }
        }

        /// <summary>
        /// Получает список пользователей из БД, принадлежащих группе проектов
        /// </summary>
        /// <param name="groupId">id группы проектов</param>
        /// <returns>Вовращает список пользователей <list type="User"></returns>
        internal IList<User> GetGroupMembers(Guid groupId)
        {
            try
            {
                var userDal = new UserRepository(_connection);
                // Passes the group id to the repository's GetUsersByManager.
                return userDal.GetUsersByManager(groupId);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении списка пользователей.]", exc.Message);
                throw new Exception(string.Format("[Ошибка при получении списка пользователей.]", exc));
            }
        }

        /// <summary>
        /// Создает пользователя в БД
        /// </summary>
        /// <param name="user">Модель пользователя</param>
        internal int CreateUser(User user)
        {

            // Opened before the try, so a failure to begin the transaction propagates unlogged and
            // unwrapped; every step below shares it.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserRepository(_connection);
                var createdUserRights = new ProjectGroupUserRoleRepository(_connection);

                var createdUserId = userDal.InsertUser(user, transaction);
                // Role rows need the id returned by InsertUser, so they follow it in the same
                // transaction; if either insert fails, the rollback undoes both.
                createdUserRights.InsertUserRoles(createdUserId, user.UserRoles, transaction);

                transaction.Commit();
                // Success always returns 1; failure throws instead of returning another value.
                return 1;
            }
            catch (Exception exc)
            {
                transaction.Rollback();
                post.ErrorFormat("[Ошибка добавлении нового пользователя.]", exc.Message);
                throw new Exception(string.Format("[Ошибка добавлении нового пользователя.]", exc));
            }
        }

        /// <summary>
        /// Обновляет пользователя в БД
        /// </summary>
        /// <param name="user">Модель пользователя</param>
        internal void UpdateUser(User user)
        {
            // Only one repository call, still inside a ReadCommitted transaction that is committed
            // on success and rolled back on failure.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserRepository(_connection);
                userDal.UpdateUser(user, transaction);
                transaction.Commit();
            }
            catch (Exception exc)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                post.ErrorFormat("[Ошибка при обновлении информации о пользователе [{0}].]", user.Login, exc.Message);
                throw new Exception(string.Format("[Ошибка при обновлении информации о пользователе [{0}].]", user.Login, exc));
            }
        }

        /// <summary>
        /// Обновляет пользователя в БД
        /// </summary>
        /// <param name="user">Модель пользователя</param>
        internal void UpdateUserDetails(User user)
        {
            // Same steps as UpdateUser, calling the same repository method.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserRepository(_connection);
                userDal.UpdateUser(user, transaction);
                transaction.Commit();
            }
            catch (Exception exc)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                post.ErrorFormat("[Ошибка при обновлении информации о пользователе [{0}].]", user.Login, exc.Message);
                throw new Exception(string.Format("[Ошибка добавлении нового пользователя.]", exc));
            }
        }

        /// <summary>
        /// Удаляет пользователя из БД
        /// </summary>
        /// <param name="user">Модель пользователя</param>
        internal void DeleteUser(User user)
        {
            // The user's role rows are deleted before the user row, both inside one transaction,
            // so a failure in either step rolls back both deletions.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var userDal = new UserRepository(_connection);
                var userRoleDal = new ProjectGroupUserRoleRepository(_connection);
                userRoleDal.DeleteUserRolesByUser(user.Id, transaction);
                userDal.DeleteUser(user.Id, transaction);

                transaction.Commit();
            }
            catch (Exception exc)
            {
                transaction.Rollback();
                post.ErrorFormat("[Ошибка при обновлении информации о пользователе.]", exc.Message);
                throw new Exception(string.Format("[Ошибка при обновлении информации о пользователе.]", exc));
            }
        }
    }
}
