/*
 * Counts and inserts debtor–contact links in the DeptorContacts table, using a connection supplied
 * by the caller. The count tells a caller whether a pair is already linked before it calls
 * AddDeptorContacts, which inserts without checking. Both methods wrap database errors in
 * ApplicationException.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;

namespace GARTARO.Subsidiary.Data.DAO
{
    internal class DeptorContactsDAO
    {
        private readonly IDbConnection _conn;

        public DeptorContactsDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        public int GetDeptorContactsCount(Guid deptorId, Guid contactId)
        {
            StringBuilder sb = new StringBuilder();

            // PostgreSQL returns COUNT(*) as bigint, so it is cast to int here so that GetInt32
            // below can read it. Other providers get the plain COUNT(*).
            if (DBCommandsHelper.IsPostgresql(_conn))
            {
                sb.Append("SELECT COUNT(*)::int FROM DeptorContacts ");
            }
            else
            {
                sb.Append("SELECT COUNT(*) FROM DeptorContacts ");
            }
            
            sb.Append("WHERE deptor_id = @deptor_id AND contact_id = @contact_id");

            IDataReader rdr = null;

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, deptorId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@contact_id", DbType.Guid, contactId);

                    using (rdr = cmd.ExecuteReader())
                    {
                        int count = 0;
                        // If there is no row or the value is NULL, the count stays 0.
                        if (rdr.Read() && !DBCommandsHelper.IsDbNull(rdr.GetValue(0)))
                            count = rdr.GetInt32(0);

                        return count;
                    }
                }
            }
            catch (Exception ex)
            {
                // Closes the reader if it was opened and is still open, then wraps the error.
                if (rdr != null && !rdr.IsClosed)
                    rdr.Close();

                throw new ApplicationException("Произошла ошибка при получении количества контролирующих лиц должника", ex);
            }
        }

        /// <summary>
        /// Inserts the pair without checking for an existing link. Any database error, such as a
        /// constraint violation on a duplicate, is raised as an ApplicationException.
        /// </summary>
        public void AddDeptorContacts(Guid deptorId, Guid contactId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("INSERT INTO DeptorContacts (deptor_id, contact_id) ");
            sb.Append("VALUES (@deptor_id, @contact_id)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    
                    DBCommandsHelper.AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, deptorId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@contact_id", DbType.Guid, contactId);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при привязке КДЛ к процедуре", ex);
            }
        }
    }
}
