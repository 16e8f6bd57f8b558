/*
 * Checks for and creates rows in the ManagerDeptor link table, where each row pairs a manager_id
 * with a deptor_id. Unlike the static DAOs, this class keeps the connection passed to its
 * constructor and uses it for both calls, while the caller still supplies the transaction.
 * InsertRow does not look for an existing pair itself; IsExist is the check this class offers
 * before inserting.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using static GARTARO.DBHelpers.DBCommandsHelper;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class ManagerDeptorDAO
    {
        private IDbConnection _conn;

        public ManagerDeptorDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Returns true when at least one row links the pair. On PostgreSQL, COUNT(*) yields
        /// bigint, so it is cast to int4 to give the int that ExecuteScalar&lt;int&gt; is asked
        /// for; Access gets a plain COUNT(*).
        /// </summary>
        public bool IsExist(Guid deptorId, Guid managerId, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            if (_conn.IsMSAccess())
            {
                sb.Append("SELECT COUNT(*) FROM ManagerDeptor ");
            }
            else if (IsPostgresql(_conn))
            {
                sb.Append("SELECT COUNT(*)::int4 FROM ManagerDeptor ");
            }
            sb.Append("WHERE deptor_id = @deptor_id AND manager_id = @manager_id");
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@deptor_id", DbType.Guid, deptorId);
                    cmd.AddParameterWithValue("@manager_id", DbType.Guid, managerId);
                    return ExecuteScalar<int>(cmd) > 0;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при определении наличия связи управляющий-должник.", ex);
            }
        }
        
        /// <summary>
        /// Inserts one link row for the pair. Any database error is rethrown as
        /// ApplicationException with the original kept as inner exception.
        /// </summary>
        public void InsertRow(Guid deptorId, Guid managerId, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            sb.Append("INSERT INTO ManagerDeptor (manager_id, deptor_id) ");
            sb.Append("VALUES (@manager_id, @deptor_id)");
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@manager_id", DbType.Guid, managerId);
                    cmd.AddParameterWithValue("@deptor_id", DbType.Guid, deptorId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при создании связи управляющий-должник.", ex);
            }
        }
    }
}
