/*
 * Runs the queries FileStorageBO needs to name storage folders: a manager's saved folder or full
 * name, a debtor's name, a procedure type short name, and whether a procedure is closed. Most
 * lookups come in two forms: one keyed by the ManagerProcedure id through joins, and one keyed
 * directly by manager, debtor or procedure ids. Every command is created on the connection given
 * to the constructor and joins the caller's transaction when one is passed. Database NULLs in
 * scalar results come back as null, or as false for the closed flag.
 */
using System;
using System.Data;
using System.Text;

namespace GARTARO.Data.CS.FileStorage.DAO
{
    public class FileStorageDAO
    {
        private IDbConnection _Conn;

        public FileStorageDAO(IDbConnection conn)
        {
            this._Conn = conn;
        }

        public string GetSavedManagerFolderByManagerId(Guid managerId, IDbTransaction tr = null)
        {
            // Reads Manager.filestorage for one manager through a shared helper that builds a
            // select by Guid key for the listed columns.
            var cmd = Common.CreateSelectByGuidCommandWithColumns(_Conn, "Manager", new[] { "filestorage" }, "manager_id", managerId);

            return ExecuteScalar(cmd, tr);
        }

        /// <summary>
        /// Reaches the same column from a ManagerProcedure row through its manager_id; the id is
        /// bound as a parameter.
        /// </summary>
        public string GetSavedManagerFolderByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT M.filestorage FROM ManagerProcedure MP ");
            sql.Append("INNER JOIN Manager M ");
            sql.Append("ON M.manager_id = MP.manager_id ");
            sql.Append("WHERE MP.manproc_id = @manproc_id");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            Common.AddParameter(cmd, "@manproc_id", manprocId);

            return ExecuteScalar(cmd, tr);
        }

        /// <summary>
        /// Attaches the transaction, runs the command, disposes it, and returns null when
        /// Common.IsDBNull reports the result as empty. Any failure is rethrown as an Exception
        /// with a message about the manager folder, with the original kept as the inner exception.
        /// </summary>
        private string ExecuteScalar(IDbCommand cmd, IDbTransaction tr = null)
        {
            if (tr != null)
            {
                cmd.Transaction = tr;
            }

            try
            {
                using (cmd)
                {
                    var result = cmd.ExecuteScalar();

                    if (!Common.IsDBNull(result))
                    {
                        return result.ToString();
                    }

                    return null;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении папки управляющего из базы данных", ex);
            }
        }

        public string GetManagerFolderFromFullnameByManagerId(Guid managerId, IDbTransaction tr = null)
        {
            var columns = new[] { "lastname", "firstname", "middlename" };
            // The column order lastname, firstname, middlename matters because ExecuteReader reads
            // by index.
            var cmd = Common.CreateSelectByGuidCommandWithColumns(_Conn, "Manager", columns, "manager_id", managerId);

            return ExecuteReader(cmd, tr);
        }

        public string GetManagerFolderFromFullnameByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT lastname, firstname, middlename FROM ManagerProcedure MP ");
            sql.Append("INNER JOIN Manager M ");
            sql.Append("ON M.manager_id = MP.manager_id ");
            sql.Append("WHERE MP.manproc_id = @manproc_id");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            Common.AddParameter(cmd, "@manproc_id", manprocId);

            return ExecuteReader(cmd, tr);
        }

        /// <summary>
        /// Only the first row is read; NULL columns, or no row at all, leave empty strings. The
        /// name is assembled as in FileStorageBO.sGetManagerFolder but is not normalized here,
        /// since the BO normalizes it. Example: no row gives "Документы " with a trailing space.
        /// </summary>
        private string ExecuteReader(IDbCommand cmd, IDbTransaction tr = null)
        {
            if (tr != null)
            {
                cmd.Transaction = tr;
            }

            try
            {
                var lastname = string.Empty;
                var firstname = string.Empty;
                var middlename = string.Empty;

                using (cmd)
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                lastname = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                firstname = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                middlename = reader.GetString(2);
                            }
                        }
                    }
                }

                var sql = new StringBuilder();
                sql.Append("Документы");
                sql.AppendFormat(" {0}", lastname);

                if (firstname.Length >= 1 || middlename.Length >= 1)
                {
                    sql.Append(" ");

                    if (firstname.Length >= 1)
                    {
                        sql.Append(firstname[0]);
                    }
                    if (middlename.Length >= 1)
                    {
                        sql.Append(middlename[0]);
                    }
                }

                return sql.ToString();
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении папки управляющего на основе ФИО управляющего", ex);
            }
        }

        public string GetDebtorNameByDebtorId(Guid debtorId, IDbTransaction tr = null)
        {
            // Table and key names are used as spelled in the schema ("Deptor", "deptor_id").
            var cmd = Common.CreateSelectByGuidCommandWithColumns(_Conn, "Deptor", new[] { "name" }, "deptor_id", debtorId);

            return this.ExecuteDebtorNameScalar(cmd, tr);
        }

        public string GetDebtorNameByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT D.name FROM ManagerProcedure MP ");
            sql.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            sql.Append("WHERE MP.manproc_id = @manproc_id");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            Common.AddParameter(cmd, "@manproc_id", manprocId);

            return ExecuteDebtorNameScalar(cmd, tr);
        }

        /// <summary>
        /// Unlike ExecuteScalar, failures here propagate unwrapped; the transaction is attached
        /// inside the using block.
        /// </summary>
        private string ExecuteDebtorNameScalar(IDbCommand cmd, IDbTransaction tr = null)
        {
            using (cmd)
            {
                if (tr != null)
                {
                    cmd.Transaction = tr;
                }

                var result = cmd.ExecuteScalar();

                if (!Common.IsDBNull(result))
                {
                    return result.ToString();
                }

                return null;
            }
        }

        public string GetProcedureTypeShortnameByProcedureId(Guid procedureId, IDbTransaction tr = null)
        {
            var cmd = Common.CreateSelectByGuidCommandWithColumns(_Conn, "ProcedureList", new[] { "shortname" }, "procedure_id", procedureId);

            return this.ExecuteProcedureShortnameScalar(cmd, tr);
        }

        public string GetProcedureTypeShortnameByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT P.shortname FROM ManagerProcedure MP ");
            sql.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
            sql.Append("WHERE MP.manproc_id = @manproc_id");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            Common.AddParameter(cmd, "@manproc_id", manprocId);

            return ExecuteProcedureShortnameScalar(cmd, tr);
        }

        /// <summary>
        /// Same logic as ExecuteDebtorNameScalar: null for a database NULL, and exceptions are not
        /// wrapped.
        /// </summary>
        private string ExecuteProcedureShortnameScalar(IDbCommand cmd, IDbTransaction tr = null)
        {
            using (cmd)
            {
                if (tr != null)
                {
                    cmd.Transaction = tr;
                }

                var result = cmd.ExecuteScalar();

                if (!Common.IsDBNull(result))
                {
                    return result.ToString();
                }

                return null;
            }
        }

        /// <summary>
        /// Returns false when Common.IsDBNull reports the value as empty; otherwise the value is
        /// cast to bool, so the column must come back as a boolean.
        /// </summary>
        public bool IsProcedureClosed(Guid manprocId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT closed FROM ManagerProcedure ");
            sql.Append("WHERE manproc_id = @manproc_id");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            if (tr != null)
            {
                cmd.Transaction = tr;
            }
            Common.AddTypedParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

            var result = cmd.ExecuteScalar();

            return !Common.IsDBNull(result) && (bool)result;
        }

        /// <summary>
        /// If several rows match all three ids, ExecuteScalar uses the first row returned.
        /// </summary>
        public bool IsProcedureClosed(Guid managerId, Guid debtorId, Guid procedureId, IDbTransaction tr = null)
        {
            var sql = new StringBuilder();
            sql.Append("SELECT closed FROM ManagerProcedure ");
            sql.Append("WHERE manager_id = @manager_id ");
            sql.Append("AND deptor_id = @deptor_id ");
            sql.Append("AND procedure_id = @procedure_id ");

            var cmd = this._Conn.CreateCommand();
            cmd.CommandText = sql.ToString();
            if (tr != null)
            {
                cmd.Transaction = tr;
            }
            Common.AddTypedParameter(cmd, "@manager_id", DbType.Guid, managerId);
            Common.AddTypedParameter(cmd, "@deptor_id", DbType.Guid, debtorId);
            Common.AddTypedParameter(cmd, "@procedure_id", DbType.Guid, procedureId);

            var result = cmd.ExecuteScalar();

            return !Common.IsDBNull(result) && (bool)result;
        }
    }
}
