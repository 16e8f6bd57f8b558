/*
 * Reads one user row by id inside a given transaction and maps its columns into a UserRow. The
 * command comes from DBCommandsHelper.GetByIdCommand for table UserList keyed by user_id and runs
 * on the connection passed to the constructor. Only the first returned row is read.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using log4net;
using System;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    class UserDAO
    {
        /// <summary>
        /// Connection supplied by the caller; this class neither opens nor closes it, and the
        /// transaction passed to GetUserById has to belong to this same connection.
        /// </summary>
        IDbConnection _conn;

        public UserDAO(IDbConnection conn)
        {
            this._conn = conn;
        }

        public UserRow GetUserById(Guid userId, IDbTransaction tr)
        {
            try
            {
                IDbCommand comm = DBCommandsHelper.GetByIdCommand(_conn, "UserList", "user_id", userId);
                // The transaction must be set because the command runs on a connection that
                // already has an open transaction; providers such as SqlClient reject a command
                // executed without it.
                comm.Transaction = tr;

                using (comm)
                {
                    using (IDataReader r = comm.ExecuteReader())
                    {
                        if (r.Read())
                        {
                            var user = new UserRow();
                            // Columns are matched by name, so their order does not matter; unknown
                            // columns are ignored, and NULL columns are skipped, leaving the
                            // UserRow property at its default value.
                            for (int i = 0; i < r.FieldCount; i++)
                            {
                                if (!r.IsDBNull(i))
                                {
                                    switch (r.GetName(i))
                                    {
                                        case "user_id":
                                            user.Id = r.GetGuid(i);
                                            break;
                                        case "manager_id":
                                            user.ManagerId = r.GetGuid(i);
                                            break;
                                        case "login":
                                            user.Login = r.GetString(i);
                                            break;
                                        case "password":
                                            user.Password = r.GetString(i);
                                            break;
                                        case "fullname":
                                            user.FullName = r.GetString(i);
                                            break;
                                        case "position":
                                            user.Position = r.GetString(i);
                                            break;
                                        case "email":
                                            user.Email = r.GetString(i);
                                            break;
                                        case "notify_about_task":
                                            user.NotifyAboutTask = r.GetBoolean(i);
                                            break;
                                        case "scheduller_options":
                                            user.SchedullerOptions = r.GetString(i);
                                            break;
                                    }
                                }
                            }
                            return user;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a type mismatch in a Get call, is rethrown as
                // ApplicationException with the original as the inner exception.
                throw new ApplicationException("Произошла ошибка при получении данных пользователя по идентификатору.", ex);
            }

            // Reached only when the query returns no row, so callers get null for an unknown id.
            return null;
        }
    }
}
