/*
 * Reads manager details for a manager procedure by joining ManagerProcedure to Manager on
 * manager_id, keyed by manproc_id. One method fills the typed ManagerDS through a data adapter
 * obtained for the connection. The other reads the manager's name parts and the procedure's
 * verdict_id into a ControlPersonDocumentProcedureData. Both methods use a connection supplied by
 * the caller and wrap failures in ApplicationException.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.Subsidiary.Data.Datasets;
using GARTARO.Subsidiary.Data.Models;

namespace GARTARO.Subsidiary.Data.DAO
{
    internal class ManagerDAO
    {
        private readonly IDbConnection _conn;

        public ManagerDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        public ManagerDS GetManagerInfoByManagerProcedure(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT M.manager_id, M.lastname, M.firstname, ");
            sb.Append("M.middlename, M.inn FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN Manager M ");
            sb.Append("ON MP.manager_id = M.manager_id ");
            sb.Append("WHERE MP.manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    // The adapter comes from the helper and is chosen from the connection. Only
                    // SelectCommand is set, so the adapter is used here for reading only.
                    IDbDataAdapter da = DBCommandsHelper.GetAdapter(_conn);

                    da.SelectCommand = cmd;
                    // Fill names the first result table "Table" by default. This mapping sends the
                    // rows into the dataset's Manager table instead of a new table.
                    da.TableMappings.Add("Table", "Manager");

                    ManagerDS ds = new ManagerDS();

                    // The dataset is filled before the using block disposes the command, so the
                    // returned data stays usable afterwards.
                    da.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении управляющего по процедуре", ex);
            }
        }
        
        /// <summary>
        /// If no row matches, the returned object keeps its initial values. If several rows match,
        /// the last row's non-NULL columns win.
        /// </summary>
        public ControlPersonDocumentProcedureData GetMimelioDocumentProcedureData(Guid manprocId)
        {
            ControlPersonDocumentProcedureData data = new ControlPersonDocumentProcedureData();
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT M.lastname, M.firstname, M.middlename, MP.verdict_id ");
            sb.Append("FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN Manager M ON M.manager_id = MP.manager_id ");
            sb.Append("WHERE MP.manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                                data.ManagerLastname = reader.GetString(0);

                            if (!reader.IsDBNull(1))
                                data.ManagerFirstname = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                data.ManagerMiddlename = reader.GetString(2);

                            // verdict_id is read with GetString into CaseNumber, so the column
                            // must come back as text or the read throws and is wrapped below.
                            if (!reader.IsDBNull(3))
                                data.CaseNumber = reader.GetString(3);
                        }
                    }

                    return data;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении данных АУ и номера процедуры, для загрузки справки о КДЛ.",
                                               ex);
            }
        }
    }
}
