/*
 * Looks up the debtor tied to a manager procedure by joining ManagerProcedure to Deptor on
 * deptor_id. It returns the debtor's OGRN, its id, or its INN and OGRN together. Each query is
 * keyed by manproc_id and runs on a connection supplied by the caller. Empty results map to
 * neutral values (an empty string, Guid.Empty or an unfilled MimelioDebtorData) instead of
 * exceptions. Database errors are rethrown as ApplicationException with the original as the inner
 * exception.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.Subsidiary.Data.Models;

namespace GARTARO.Subsidiary.Data.DAO
{
    internal class DeptorDAO
    {
        private IDbConnection _conn;

        public DeptorDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// ExecuteScalar reads the first column of the first row. Whenever IsDbNull reports no
        /// value, the method returns an empty string, so a caller cannot tell a missing procedure
        /// from a debtor with no OGRN.
        /// </summary>
        public string GetDebtorOgrn(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT D.ogrn FROM Deptor D ");
            sb.Append("INNER JOIN ManagerProcedure MP ON MP.deptor_id = D.deptor_id ");
            sb.Append("WHERE MP.manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    object debtorOgrn = cmd.ExecuteScalar();

                    if (!DBCommandsHelper.IsDbNull(debtorOgrn))
                    {
                        // ToString turns the result into text whatever type the provider returns
                        // for the ogrn column.
                        return debtorOgrn.ToString();
                    }
                    else
                    {
                        return string.Empty;
                    }
                }                
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении ОГРН должника", ex);
            }
        }

        /// <summary>
        /// Returns Guid.Empty when no value is found. Otherwise the value is cast directly, so the
        /// provider must return deptor_id as a System.Guid or the cast throws and is wrapped below.
        /// </summary>
        public Guid GetDeptorId(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT D.deptor_id FROM Deptor D ");
            sb.Append("INNER JOIN ManagerProcedure MP ON MP.deptor_id = D.deptor_id ");
            sb.Append("WHERE MP.manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    object debtorId = cmd.ExecuteScalar();

                    if (!DBCommandsHelper.IsDbNull(debtorId))
                    {
                        return (Guid)debtorId;
                    }
                    else
                    {
                        return Guid.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении идентификатора должника", ex);
            }
        }

        /// <summary>
        /// Unlike the two scalar methods, this one reads through a data reader. If several rows
        /// match, each row overwrites the previous one, and a NULL column leaves its property as
        /// the model set it.
        /// </summary>
        public MimelioDebtorData GetDebtorInnOgrn(Guid manprocId)
        {
            MimelioDebtorData data = new MimelioDebtorData();
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT D.inn, D.ogrn FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN Deptor D ");
            sb.Append("ON D.deptor_id = MP.deptor_id ");
            sb.Append("WHERE manproc_id = @manproc_id");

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
                                data.Inn = reader.GetString(0);

                            if (!reader.IsDBNull(1))
                                data.Ogrn = reader.GetString(1);
                        }
                    }

                    // Returned whether or not a row matched. An unmatched procedure gives an
                    // object whose Inn and Ogrn were never assigned.
                    return data;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении ИНН и ОГРН должника, для сбора данных КДЛ",
                                               ex);
            }
        }
    }
}
