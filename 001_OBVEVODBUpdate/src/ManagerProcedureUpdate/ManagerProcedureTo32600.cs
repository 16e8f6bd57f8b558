/*
 * Moves each procedure's single continuation date from procedure_continue into
 * procedure_continue_history_json as a one-element JSON array. Update first reads every non-null
 * date into a dictionary keyed by manproc_id, then issues one parameterized UPDATE per procedure,
 * all inside the caller's transaction. Any existing history JSON for those procedures is
 * overwritten, not merged. Read and write failures are rethrown as DBUpdateException with the
 * original as inner exception.
 */
#region Usings

using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using OBVEVO.Data;
using OBVEVO.Data.BO;

#endregion

namespace OBVEVO.DBUpdate.ManagerProcedureUpdate
{
    //Перенос данных о дате продления из старых полей
    // в новые поля для истории продления

    public class ManagerProcedureTo32600
    {
        #region Nested Types

        /// <summary>
        /// Shape of one history entry as serialized to JSON; entries written here always carry a
        /// null CourtDocDate.
        /// </summary>
        private class ProcedureContinueInfo
        {
            #region Auto-properties

            public DateTime? CourtDocDate { get; set; }
            public DateTime ProcedureContinueDate { get; set; }

            #endregion
        }

        #endregion

        #region Vars

        /// <summary>
        /// Makes DateTime values serialize as day.month.year strings, e.g. 5 March 2020 becomes
        /// "05.03.2020", so no time part reaches the JSON.
        /// </summary>
        private readonly JsonSerializerSettings serializerSettings
            = new JsonSerializerSettings
            {
                DateFormatString = "dd.MM.yyyy",
            };
        private static ILog log = LogManager.GetLogger(typeof(ManagerProcedureTo32600));

        #endregion

        #region Functions

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            log.Info("Перенос дат продления процедуры в данные об истории продления процедуры 3.25.0.1 - 3.26.0.0..");
            // All dates are collected first, so the data reader is closed before any UPDATE runs
            // on the same connection and transaction.
            Dictionary<Guid, DateTime> procedureContinueDates = GetProcedureContinueDates(conn, updateTrans);
            foreach (Guid procId in procedureContinueDates.Keys)
            {
                DateTime continueDate = procedureContinueDates[procId];
                UpdateProceduteContinueDate(conn, updateTrans, procId, continueDate);
            }
            log.Info("..Даты продления процедур перенесены.");
        }
        private Dictionary<Guid, DateTime> GetProcedureContinueDates(IDbConnection conn, IDbTransaction trans)
        {
            Dictionary<Guid, DateTime> result = new Dictionary<Guid, DateTime>();

            string query = "SELECT manproc_id, procedure_continue FROM ManagerProcedure " +
                        "WHERE procedure_continue IS NOT NULL";

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    cmd.Transaction = trans;

                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            Guid manprocId = dr.GetGuid(0);
                            DateTime procedureContinueDate = dr.GetDateTime(1);
                            // Drops the time of day, e.g. 2020-03-05 14:30 becomes 2020-03-05
                            // 00:00, matching the date-only JSON format.
                            procedureContinueDate = procedureContinueDate.Date;
                            // Dictionary.Add throws on a repeated manproc_id; that would surface
                            // as the DBUpdateException below.
                            result.Add(manprocId, procedureContinueDate);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при загрузке списка процедур с датами продления.", ex);
            }
        }
        private void UpdateProceduteContinueDate(IDbConnection conn, IDbTransaction trans, Guid manprocId, DateTime continueDate)
        {
            ProcedureContinueInfo[] historyItems = new ProcedureContinueInfo[]
            {
                new ProcedureContinueInfo
                {
                    CourtDocDate = null,
                    ProcedureContinueDate = continueDate
                }
            };
            // For 5 March 2020 this yields
            // [{"CourtDocDate":null,"ProcedureContinueDate":"05.03.2020"}], using the property
            // names as declared.
            string proceduteContinueHistoryJson = JsonConvert.SerializeObject(historyItems, serializerSettings);

            StringBuilder query = new StringBuilder();
            query.Append("UPDATE ManagerProcedure ");
            query.Append("SET procedure_continue_history_json = @procedure_continue_history_json ");
            query.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    cmd.Transaction = trans;

                    AddParameter(cmd, "@procedure_continue_history_json", DbType.String, proceduteContinueHistoryJson);
                    AddParameter(cmd, "@manproc_id", DbType.Guid, manprocId);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении информации о дате продления процедуры.", ex);
            }
        }
        /// <summary>
        /// Builds a provider-neutral parameter with an explicit DbType, so the Guid and string
        /// values are typed without relying on provider inference.
        /// </summary>
        private void AddParameter(IDbCommand cmd, string parameterName, DbType type, object value)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.DbType = type;
            param.Value = value;
            cmd.Parameters.Add(param);
        }

        #endregion
    }
}
