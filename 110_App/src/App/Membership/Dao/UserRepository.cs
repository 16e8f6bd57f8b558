/*
 * Stores, loads, updates and deletes user records, building SQL from StringTable fragments and,
 * for the user column list, from UserMapper.BuildUserSelectSql. Reads fill a UserDataSet through a
 * data adapter and turn each record into a User with UserMapper.ToUser, so every select must
 * return the columns that mapper reads. Each write runs one command inside the transaction the
 * caller passes. Several statements differ between PostgreSQL and other databases, chosen by
 * DatabaseHelpers.IsPostgres on every call, and errors reach the caller as DataMappingException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.Domain;
using App.DocumentScanning;
using App.Resources;
using App.WebHost;
using Dialogs;
using log4net;

namespace App.Membership.Dao
{
    /// <summary>
    /// Данные в таблице users.
    /// </summary>
    internal class UserRepository : DbAccessBase
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(UserRepository));

        public UserRepository(IDbConnection connection)
            : base(connection)
        {
        }

        #region IUserModel Members

        /// <summary>
        /// Созраняет пользователя в БД.
        /// </summary>
        /// <param name="user"></param>
        /// <param name="transaction">Активная транзакция</param>
        /// <returns>External id saved user.</returns>
        public Guid InsertUser(User user, IDbTransaction transaction)
        {
            // The id is generated here instead of being taken from user.Id, and it is what the
            // method returns. Callers must use the returned value to refer to the new row.
            Guid id = Guid.NewGuid();
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.InsertInto());
            sqlText.Append(StringTable.UsersTableOpen());
            // The column list reuses the select column builder. When ManagerId is Guid.Empty, the
            // isAdmin flag drops the manager column, and the manager value and parameter below are
            // skipped too, which keeps columns, values and parameters in step. A user with no
            // manager therefore gets one column and one value fewer.
            sqlText.Append(UserMapper.BuildUserSelectSql(DatabaseHelpers.IsPostgres(Connection), user.ManagerId == Guid.Empty));
            sqlText.Append(StringTable.ValuesClause());
            sqlText.Append(StringTable.InsertUserIdValue());
            if (user.ManagerId != Guid.Empty)
                sqlText.Append(StringTable.InsertManagerIdValue());
            sqlText.Append(StringTable.InsertUserValues1());
            sqlText.Append(StringTable.InsertUserValues2());
            sqlText.Append(StringTable.CloseBrace());
            
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = sqlText.ToString();
                    // The manager parameter is added only under the same condition that appended
                    // the manager value fragment.
                    DatabaseHelpers.AddParameter(command, StringTable.CachedString754(), id);
                    if (user.ManagerId != Guid.Empty)
                        DatabaseHelpers.AddParameter(command, StringTable.CachedString746(), user.ManagerId);
                    DatabaseHelpers.AddParameter(command, StringTable.InsertLoginParameter(), user.Login);
                    DatabaseHelpers.AddParameter(command, StringTable.PasswordParameter(), user.Password);
                    DatabaseHelpers.AddParameter(command, StringTable.FullNameParameter(), user.FullName);
                    // The access level is always sent as 1; user.AccessLevel is not read by this
                    // method.
                    DatabaseHelpers.AddParameter(command, StringTable.AccessLevelParameter(), 1);
                    DatabaseHelpers.AddParameter(command, StringTable.PositionParameter(), user.Position);
                    DatabaseHelpers.AddParameter(command, StringTable.EmailParameter(), user.Email);
                    DatabaseHelpers.AddParameter(command, StringTable.NotifyAboutTaskParameter(), user.NotifyAboutTask);
                    command.ExecuteNonQuery();
                    // The id is returned only after ExecuteNonQuery succeeds. On failure it is
                    // discarded, and the error is logged with the login and then rethrown.
                    return id;
                }
            }
            catch (Exception error)
            {
                Log.ErrorFormat("Ошибка при сохраении пользователя с логином - ({0}) - {1}.", user.Login, error);
                throw new DataMappingException("Ошибка при изменении данных.", error);
            }
        }

        /// <summary>
        /// Загружает данные о пользователе по идентификатору
        /// </summary>
        /// <param name="id"></param>
        /// <returns>Объект user или null если такой записи в базе нет.</returns>
        public User GetUserById(Guid id)
        {
            try
            {
                // The SQL is built inside the try here, so even a failure while choosing the
                // dialect or assembling the text becomes DataMappingException.
                StringBuilder sqlText = new StringBuilder();
                sqlText.Append(StringTable.Select());
                // Passing false keeps the manager column so ToUser can read it. WhereId is the
                // same filter fragment that UpdateUser ends with.
                sqlText.Append(UserMapper.BuildUserSelectSql(DatabaseHelpers.IsPostgres(Connection), false));
                sqlText.Append(StringTable.FromUsers());
                sqlText.Append(StringTable.WhereId());
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // The id is bound under the parameter name that WhereId expects; UpdateUser
                    // uses the same name for the same filter.
                    DatabaseHelpers.AddParameter(command, StringTable.LocalText644(), id);

                    UserDataSet data = new UserDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UsersTable());
                    adapter.Fill(data);

                    // Only the first row is mapped. With no rows the method returns null, so
                    // callers must check for it.
                    if (data.Users.Count > 0)
                    {
                        return UserMapper.ToUser(data.Users[0]);
                    }
                    return null;
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Ошибка при загрузке пользователя по id.", error);
            }
        }

        /// <summary>
        /// Загружает объект user по login
        /// </summary>
        /// <param name="login"></param>
        /// <returns>Объект user или null если такой записи в базе нет.</returns>
        public User GetUserByLogin(String login)
        {
            try
            {
                // This has the same shape as GetUserById but uses the login filter. If several
                // rows share a login, only the first one returned is mapped.
                StringBuilder sqlText = new StringBuilder();
                sqlText.Append(StringTable.Select());
                sqlText.Append(UserMapper.BuildUserSelectSql(DatabaseHelpers.IsPostgres(Connection), false));
                sqlText.Append(StringTable.FromUsers());
                sqlText.Append(StringTable.WhereLogin());
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    DatabaseHelpers.AddParameter(command, StringTable.LoginParameter(), login);

                    UserDataSet data = new UserDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UsersTable());
                    adapter.Fill(data);

                    if (data.Users.Count > 0)
                    {
                        return UserMapper.ToUser(data.Users[0]);
                    }
                    return null;
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Ошибка при загрузке пользователя по id.", error);
            }
        }

        /// <summary>
        /// Возвращает коллекцию всех пользоватей.
        /// </summary>
        /// <returns>Колекция пользоватей</returns>
        public IList<User> GetAllUsers()
        {
            // There is no filter; the last fragment sets the ordering. An empty table gives an
            // empty list, not null.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            sqlText.Append(UserMapper.BuildUserSelectSql(DatabaseHelpers.IsPostgres(Connection), false));
            sqlText.Append(StringTable.FromUsers());
            sqlText.Append(StringTable.OrderByLogin());
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    UserDataSet data = new UserDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UsersTable());
                    adapter.Fill(data);
                    List<User> list = new List<User>();
                    if (data.Users.Count > 0)
                    {
                        foreach (UserDataSet.UserRecord row in data.Users)
                        {
                            list.Add(UserMapper.ToUser(row));
                        }
                    }
                    return list;
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Неудалось загрузить данные.", error);
            }
        }

        /// <summary>
        /// Возвращает коллекцию пользоватей менеджера.
        /// </summary>
        /// <returns>Колекция пользоватей</returns>
        public IList<User> GetUsersByManager(Guid managerId)
        {
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            sqlText.Append(UserMapper.BuildUserSelectSql(DatabaseHelpers.IsPostgres(Connection), false));
            sqlText.Append(StringTable.FromUsers());
            // The manager filter is bound with the same parameter name that InsertUser uses for
            // the manager value.
            sqlText.Append(StringTable.WhereManagerId());
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    UserDataSet data = new UserDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    // Adding the parameter after assigning the command to the adapter is fine,
                    // because nothing runs until Fill.
                    DatabaseHelpers.AddParameter(command, StringTable.CachedString746(), managerId);
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UsersTable());
                    adapter.Fill(data);
                    List<User> list = new List<User>();
                    if (data.Users.Count > 0)
                    {
                        foreach (UserDataSet.UserRecord row in data.Users)
                        {
                            list.Add(UserMapper.ToUser(row));
                        }
                    }
                    return list;
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Неудалось загрузить данные.", error);
            }
        }

        public IList<User> GetUsersWithFullInfo()
        {
            // This method builds its own column list instead of calling BuildUserSelectSql: a
            // six-fragment head per dialect followed by a shared three-fragment tail. Rows still
            // go through ToUser, so the query must supply every column that mapper reads.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            if (DatabaseHelpers.IsPostgres(Connection))
            {
                sqlText.Append(StringTable.FullInfoUsersPostgres1());
                sqlText.Append(StringTable.FullInfoUsersPostgres2());
                sqlText.Append(StringTable.FullInfoUsersPostgres3());
                sqlText.Append(StringTable.FullInfoUsersPostgres4());
                sqlText.Append(StringTable.FullInfoUsersPostgres5());
                sqlText.Append(StringTable.FullInfoUsersPostgres6());
            }
            else
            {
                sqlText.Append(StringTable.FullInfoUsers1());
                sqlText.Append(StringTable.FullInfoUsers2());
                sqlText.Append(StringTable.FullInfoUsers3());
                sqlText.Append(StringTable.FullInfoUsers4());
                sqlText.Append(StringTable.FullInfoUsers5());
                sqlText.Append(StringTable.FullInfoUsers6());
            }
            sqlText.Append(StringTable.FullInfoUsersTail1());
            sqlText.Append(StringTable.FullInfoUsersTail2());
            sqlText.Append(StringTable.FullInfoUsersTail3());
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    UserDataSet data = new UserDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UsersTable());
                    adapter.Fill(data);
                    List<User> list = new List<User>();
                    if (data.Users.Count > 0)
                    {
                        foreach (UserDataSet.UserRecord row in data.Users)
                        {
                            list.Add(UserMapper.ToUser(row));
                        }
                    }
                    return list;
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Неудалось загрузить данные.", error);
            }
        }

        /// <summary>
        /// Обновляет данные о пользователе.
        /// </summary>
        /// <param name="user">Объект user.</param>
        /// <param name="transaction">Активная транзакция.</param>
        public void UpdateUser(User user, IDbTransaction transaction)
        {
            // This check sits before the try, so a missing transaction reaches the caller as
            // ArgumentNullException rather than DataMappingException.
            if (transaction == null) throw new ArgumentNullException("transaction", "Переменная не должна быть равна 'NULL'");
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.UpdateUsers());
            // The SET part differs by dialect, and both forms are followed by the shared WHERE on
            // id.
            if (DatabaseHelpers.IsPostgres(Connection))
            {
                sqlText.Append(StringTable.UpdateUserSetPostgres1());
                sqlText.Append(StringTable.UpdateUserSetPostgres2());
                sqlText.Append(StringTable.UpdateUserSetPostgres3());
                sqlText.Append(StringTable.UpdateUserSetPostgres4());
                sqlText.Append(StringTable.UpdateUserSetPostgres5());
                sqlText.Append(StringTable.UpdateUserSetPostgres6());
            }
            else
            {
                sqlText.Append(StringTable.UpdateUserSet1());
                sqlText.Append(StringTable.UpdateUserSet2());
                sqlText.Append(StringTable.UpdateUserSet3());
                sqlText.Append(StringTable.UpdateUserSet4());
                sqlText.Append(StringTable.UpdateUserSet5());
                sqlText.Append(StringTable.UpdateUserSet6());
            }
            sqlText.Append(StringTable.WhereId());
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = sqlText.ToString();
                    // The row is matched by user.Id. ManagerId and AccessLevel are not bound here.
                    DatabaseHelpers.AddParameter(command, StringTable.LoginParameter(), user.Login);
                    DatabaseHelpers.AddParameter(command, StringTable.PasswordParameter(), user.Password);
                    DatabaseHelpers.AddParameter(command, StringTable.FullNameParameter(), user.FullName);
                    DatabaseHelpers.AddParameter(command, StringTable.PositionParameter(), user.Position);
                    DatabaseHelpers.AddParameter(command, StringTable.EmailParameter(), user.Email);
                    DatabaseHelpers.AddParameter(command, StringTable.NotifyAboutTaskParameter(), user.NotifyAboutTask);
                    DatabaseHelpers.AddParameter(command, StringTable.LocalText644(), user.Id);
                    // The affected-row count is not checked, so an id with no matching row
                    // completes silently.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Ошибка при обновлении данных у пользователя.", error);
            }
        }

        /// <summary>
        /// Удаляет данные о пользователей по Id
        /// </summary>
        /// <param name="id"></param>
        /// <param name="transaction">Активная транзакция</param>
        public void DeleteUser(Guid id, IDbTransaction transaction)
        {
            // This is a single prebuilt statement bound by the user id, using the same parameter
            // name as InsertUser. Role links are not touched here;
            // ProjectGroupUserRoleRepository.DeleteUserRolesByUser removes them and can share the
            // caller's transaction.
            string sqlText = StringTable.DeleteUserSql();
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddParameter(command, StringTable.CachedString754(), id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Ошибка при удалении данных у пользователя с ID.", error);
            }
        }

        #endregion
    }
}
