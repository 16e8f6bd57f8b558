/*
 * Grants full table access, plus sequence and function rights, in the public schema to every
 * non-superuser role that already holds some table privilege there. A role that lacks any of
 * SELECT, UPDATE, INSERT or DELETE on a table or view gets all four. Every such role then gets
 * USAGE on all sequences and EXECUTE on all functions in the schema. Update checks for an Npgsql
 * connection, collects the roles, then grants on tables, sequences and functions in that order,
 * all inside the caller's transaction. Each failing query or grant is rethrown as BOException
 * naming what failed.
 */
#region Usings

using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using Npgsql;
using OBVEVO.Data;

#endregion

namespace OBVEVO.DBUpdate.PGPermissionsUpdate
{
    //Обновляет права пользователей в БД на таблицы и представления

    public class PermissionsUpdate
    {
        #region Нested Types

        /// <summary>
        /// One role's privileges on one table or view; all flags start false, so a fresh instance
        /// means nothing is granted.
        /// </summary>
        private class UserTablePermissions
        {
            #region Auto-properties

            public string Username { get; set; }
            public string TableName { get; set; }
            public bool CanSelect { get; set; }
            public bool CanInsert { get; set; }
            public bool CanUpdate { get; set; }
            public bool CanDelete { get; set; }

            #endregion
        }

        #endregion

        #region Const

        /// <summary>
        /// Used as a bound parameter in the catalog queries and inlined into the GRANT text:
        /// unquoted for tables, double-quoted for sequences and functions.
        /// </summary>
        private const string SchemaName = "public";

        #endregion

        #region Functions

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Runs first, because the queries below read PostgreSQL catalogs such as pg_roles.
            CheckConnectionSupport(conn);
            // Roles are taken from existing grants, so a role with no table privilege in the
            // schema is never included and gets nothing.
            List<string> usernames = GetUsernamesFromDB(conn, updateTrans);
            UpdateUserPermissionsOnTables(usernames, conn, updateTrans);
            UpdateUserPermissionsOnSequences(usernames, conn, updateTrans);
            UpdateUserPermissionsOnFunctions(usernames, conn, updateTrans);
        }
        private void UpdateUserPermissionsOnTables(List<string> usernames, IDbConnection conn, IDbTransaction trans)
        {
            //Список таблиц и представлений в БД
            List<string> tablenames = GetTablenames(conn, trans);
            //Таблицы и представления,
            // для которых необходимо обновить права
            List<UserTablePermissions> tablePermissions
                = new List<UserTablePermissions>();
            //Проходим по всем пользователям
            foreach (string username in usernames)
            {
                // One catalog query per role gives that role's map from table name to held
                // privileges.
                Dictionary<string, UserTablePermissions> userTablePermission
                    = GetUserTablePermissions(username, conn, trans);
                //Проходим по списку таблиц
                foreach (string tablename in tablenames)
                {
                    //Если список прав пользователя
                    // на таблицу из списка содержит эту таблицу
                    if (userTablePermission.ContainsKey(tablename))
                    {
                        // E.g. a role holding only SELECT and INSERT on a table has CanUpdate and
                        // CanDelete false, so the table is queued; the GRANT then names all four,
                        // including the ones already held.
                        UserTablePermissions permission = userTablePermission[tablename];
                        //Добавляем таблицу в список,
                        // что для пользователя не хватает прав
                        if (!permission.CanDelete || !permission.CanInsert
                            || !permission.CanSelect || !permission.CanUpdate)
                            tablePermissions.Add(permission);
                    }
                    else
                    {
                        // A table on which the role holds none of the four privileges is queued
                        // with all flags false.
                        tablePermissions.Add(new UserTablePermissions()
                        {
                            Username = username,
                            TableName = tablename
                        });
                    }
                }
            }
            // Grants are issued only after all roles are checked, one GRANT statement per queued
            // role-and-table pair.
            foreach (UserTablePermissions tablePermission in tablePermissions)
                GrantTablePermissions(tablePermission.Username, tablePermission.TableName, conn, trans);
        }
        private List<string> GetUsernamesFromDB(IDbConnection conn, IDbTransaction trans)
        {
            List<string> result = new List<string>();
            StringBuilder query = new StringBuilder();
            // The inner query yields each grantee once. The join with pg_roles drops superusers
            // and any grantee that has no pg_roles entry.
            query.Append("SELECT u.grantee FROM (");
            query.Append("SELECT grantee FROM information_schema.table_privileges ");
            query.Append("WHERE table_schema = @schemaname ");
            query.Append("AND privilege_type IN ('SELECT','UPDATE','DELETE','INSERT') ");
            query.Append("GROUP BY grantee");
            query.Append(") u ");
            query.Append("INNER JOIN pg_catalog.pg_roles r ON r.rolname = u.grantee ");
            query.Append("WHERE rolsuper = false"); //исключаем суперпользователей

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    cmd.Transaction = trans;
                    cmd.AddWithValue("@schemaname", SchemaName);
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // A null grantee is skipped rather than added to the list.
                            if (!dr.IsDBNull(0))
                            {
                                result.Add(dr.GetString(0));
                            }
                        }
                        dr.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка пользователей", ex);
            }
        }
        private List<string> GetTablenames(IDbConnection conn, IDbTransaction trans)
        {
            List<string> result = new List<string>();
            StringBuilder query = new StringBuilder();
            // Only base tables and views are listed; sequences are covered by the separate
            // schema-wide grant.
            query.Append("SELECT table_name FROM information_schema.tables ");
            query.Append("WHERE table_schema = @schemaname ");
            query.Append("AND table_type IN ('BASE TABLE','VIEW')");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    cmd.Transaction = trans;
                    cmd.AddWithValue("@schemaname", SchemaName);
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            if (!dr.IsDBNull(0))
                                result.Add(dr.GetString(0));
                        }
                        dr.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка таблиц базы данных", ex);
            }
        }
        /// <summary>
        /// Folds one row per privilege into one entry per table, e.g. rows (orders, SELECT) and
        /// (orders, INSERT) give a single entry with CanSelect and CanInsert true.
        /// </summary>
        private Dictionary<string, UserTablePermissions> GetUserTablePermissions(
            string username, IDbConnection conn, IDbTransaction trans)
        {
            Dictionary<string, UserTablePermissions> result
                = new Dictionary<string, UserTablePermissions>();
            StringBuilder query = new StringBuilder();
            query.Append("SELECT table_name, privilege_type FROM information_schema.table_privileges ");
            query.Append("WHERE table_schema = @schemaname ");
            query.Append("AND privilege_type IN ('SELECT','UPDATE','DELETE','INSERT') ");
            query.Append("AND grantee = @username");
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    cmd.Transaction = trans;
                    cmd.AddWithValue("@schemaname", SchemaName);
                    cmd.AddWithValue("@username", (object)username);
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Rows with a null column or an empty table name are skipped and leave
                            // no entry.
                            if (dr.IsDBNull(0) || dr.IsDBNull(1))
                                continue;
                            string tablename = dr.GetString(0);
                            if (String.IsNullOrEmpty(tablename))
                                continue;
                            string privilege = dr.GetString(1);
                            UserTablePermissions permission = null;
                            if (result.ContainsKey(tablename))
                            {
                                permission = result[tablename];
                            }
                            else
                            {
                                permission = new UserTablePermissions()
                                {
                                    TableName = tablename,
                                    Username = username
                                };
                                result.Add(tablename, permission);
                            }
                            SetUserPrivilege(permission, privilege);
                        }
                        dr.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new BOException(
                    "Произошла ошибка при получении прав на таблицы и представления", ex);
            }
        }
        private void SetUserPrivilege(UserTablePermissions permission, string privilege)
        {
            // Any other privilege string leaves all flags unchanged; the query already limits
            // results to these four.
            switch (privilege)
            {
                case "SELECT":
                    permission.CanSelect = true;
                    break;
                case "UPDATE":
                    permission.CanUpdate = true;
                    break;
                case "DELETE":
                    permission.CanDelete = true;
                    break;
                case "INSERT":
                    permission.CanInsert = true;
                    break;
            }
        }
        /// <summary>
        /// Identifiers cannot be bound as parameters, so the table and role names are inlined
        /// through QuoteIdentifier, giving text such as GRANT … ON TABLE public."orders" TO
        /// "clerk".
        /// </summary>
        private void GrantTablePermissions(string username, string tablename, IDbConnection conn, IDbTransaction trans)
        {
            //order by SELECT, UPDATE, INSERT, DELETE
            string query = String.Format(
                "GRANT SELECT, UPDATE, INSERT, DELETE ON TABLE {0}.{1} TO {2}",
                SchemaName, QuoteIdentifier(tablename), QuoteIdentifier(username));
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    cmd.Transaction = trans;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = String.Format(
                    "Произошла ошибка при выдаче прав на таблицу {0} пользователю {1}", tablename, username);
                throw new BOException(message, ex);
            }
        }
        private void UpdateUserPermissionsOnSequences(List<string> usernames, IDbConnection connection, IDbTransaction transaction)
        {
            foreach (string username in usernames)
                UpdateUserSequencePermissions(username, connection, transaction);
        }
        private void UpdateUserSequencePermissions(string username, IDbConnection conn, IDbTransaction trans)
        {
            // In PostgreSQL, ALL SEQUENCES covers only sequences that exist when the statement
            // runs.
            string query = String.Format(
                "GRANT USAGE ON ALL SEQUENCES IN SCHEMA \"{0}\" TO {1}", SchemaName, QuoteIdentifier(username));
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    cmd.Transaction = trans;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = String.Format(
                    "Произошла ошибка при выдаче прав на последовательности пользователю {0}", username);
                throw new BOException(message, ex);
            }
        }
        private void UpdateUserPermissionsOnFunctions(List<string> usernames, IDbConnection conn, IDbTransaction trans)
        {
            foreach (string username in usernames)
            {
                UpdateUserFunctionPermissions(username, conn, trans);
            }
        }
        private void UpdateUserFunctionPermissions(string username, IDbConnection conn, IDbTransaction trans)
        {
            // As with sequences, only functions already present in the schema at run time are
            // covered.
            string query = String.Format(
                "GRANT EXECUTE ON ALL FUNCTIONS IN SCHEMA \"{0}\" TO {1}", SchemaName, QuoteIdentifier(username));
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    cmd.Transaction = trans;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                string message = String.Format(
                    "Произошла ошибка при выдаче прав на вызов функций пользователю {0}", username);
                throw new BOException(message, ex);
            }
        }
        private void CheckConnectionSupport(IDbConnection conn)
        {
            // The check compares exact types, so a subclass of NpgsqlConnection is rejected too.
            if (!conn.GetType().Equals(typeof(NpgsqlConnection)))
                throw new NotSupportedException("Данный тип подключения не поддерживается");
        }
        private static string QuoteIdentifier(string name)
        {
            // Doubles embedded quotes and wraps the name, e.g. my"role becomes "my""role"; null
            // becomes "". Quoting keeps the exact case read from the catalogs.
            return "\"" + (name ?? String.Empty).Replace("\"", "\"\"") + "\"";
        }

        #endregion
    }
}
