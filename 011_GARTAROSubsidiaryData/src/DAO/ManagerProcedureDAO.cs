/*
 * Tells whether a manager procedure's procedure_id equals either of two fixed identifiers, VU or
 * VUS, read from the caller's connection.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.Subsidiary.Data.DAO
{
    internal class ManagerProcedureDAO
    {
        private IDbConnection _conn;

        /// <summary>
        /// IsProcedureVU compares procedure_id against this value and VUS, and a match with either
        /// one returns true.
        /// </summary>
        private readonly Guid VU = new Guid("{00000007-0000-0000-0000-000000000000}");
        private readonly Guid VUS = new Guid("{00000003-0000-0000-0000-000000000000}");

        public ManagerProcedureDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        public bool IsProcedureVU(Guid manprocId)
        {
            string query = "SELECT procedure_id FROM ManagerProcedure WHERE manproc_id = @manproc_id";
            
            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    object result = cmd.ExecuteScalar();

                    // ExecuteScalar gives null when no row matches and DBNull when the column is
                    // NULL; both cases return false. Any other value must be a Guid for the cast
                    // to succeed.
                    if (result != null && result != DBNull.Value)
                    {
                        Guid procId = (Guid)result;

                        return procId == VU || procId == VUS;
                    }

                    return false;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении типа процедуры", ex);
            }
        }
    }
}
