/*
 * Reads and writes the JSON deposit details kept in the info_about_deposit column of
 * ManagerProcedure rows. GetProcedureDeposits selects procedures of three enum-mapped types, or
 * custom procedures whose parent is one of them, whose continue or finish date has been reached.
 * It turns each row into a ProcedureDepositInfoModel through ReadDepositInfoModel and returns the
 * list sorted. ReadDepositInfoModel and GetDepositInfo both go through ParseDepositInfo, which
 * supplies a default object when the column is null or empty, so such procedures count as
 * transferred in favor of AU. UpdateDepositInfo writes the object back as JSON, and every query
 * wraps its errors in DAOException.
 */
using GARTARO.Data.CS;
using GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace App.Contacts
{
    internal class CompletedProcedureDepositRepository
    {
        /// <summary>
        /// Supplied by the caller. The repository never opens or closes it, so it must already be
        /// open before any method runs.
        /// </summary>
        private IDbConnection connection;

        public CompletedProcedureDepositRepository(IDbConnection conn)
        {
            connection = conn;
        }

        /// <summary>
        /// Returns deposit summaries for finished procedures, optionally limited to one manager. It
        /// runs inside the given transaction when one is passed.
        /// </summary>
        public List<ProcedureDepositInfoModel> GetProcedureDeposits(Guid? managerId = null, IDbTransaction transaction = null)
        {
            // These ids are matched against procedure_id for standard procedures and against
            // parent_id for custom procedures. A custom procedure derived from one of these types
            // is therefore included too.
            Guid rdId = Common.GetGuidFromEnum(Common.ManagerProcedureType.Reversed);
            Guid riId = Common.GetGuidFromEnum(Common.ManagerProcedureType.Recorded);
            Guid udId = Common.GetGuidFromEnum(Common.ManagerProcedureType.Updated);
            List<ProcedureDepositInfoModel> result = new List<ProcedureDepositInfoModel>();
            // A row qualifies once its continue date, or its finish date when the continue date is
            // empty, is on or before today. Example: with today the 10th, a continue date of the
            // 12th excludes the row even if the finish date was the 5th.
            string sql = @"
SELECT 
  MP.manproc_id, MP.info_about_deposit, MP.is_deposit_actions_finished, 
  D.name as d_name, P.shortname as p_shortname, MP.procedure_continue, MP.procedure_finish, MP.closed
FROM (ManagerProcedure MP 
INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id)
INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id
WHERE ( (  P.custom = false AND P.procedure_id IN (@rd_id, @ri_id, @ud_id)  ) OR (  p.custom = true AND P.parent_id IN (@rd_id, @ri_id, @ud_id) )  ) 
AND (  (MP.procedure_continue IS NOT NULL AND MP.procedure_continue <= @finish_date) OR (MP.procedure_continue IS NULL AND MP.procedure_finish IS NOT NULL AND MP.procedure_finish <= @finish_date)  ) ";
            // The manager clause is appended last so it ANDs with the whole WHERE. Its parameter
            // is added below under the same condition, keeping the SQL and the parameters in step.
            if (managerId.HasValue)
            {
                sql += " AND manager_id = @manager_id";
            }

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = transaction;

                    Common.AddTypedParameter(command, "@rd_id", DbType.Guid, rdId);
                    Common.AddTypedParameter(command, "@ri_id", DbType.Guid, riId);
                    Common.AddTypedParameter(command, "@ud_id", DbType.Guid, udId);
                    // Uses midnight of the current local date, so the time of day does not move
                    // the cutoff.
                    Common.AddTypedParameter(command, "@finish_date", DbType.DateTime, DateTime.Now.Date);

                    if (managerId.HasValue)
                    {
                        Common.AddTypedParameter(command, "@manager_id", DbType.Guid, managerId.Value);
                    }

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // ReadDepositInfoModel returns null when the deposit info says the sum
                            // is not transferred in favor of AU. Those procedures are left out of
                            // the list.
                            ProcedureDepositInfoModel model = this.ReadDepositInfoModel(reader);
                            if (model != null)
                            {
                                result.Add(model);
                            }
                        }
                    }
                }

                // Newest closing date first. Rows with equal dates are ordered by the "debtor,
                // procedure" name.
                return result.OrderByDescending(item => item.DateCloseProcedure).ThenBy(item => item.ProcedureName).ToList();
            }
            catch (Exception ex)
            {
                // Any failure, including a bad cast or bad JSON in ReadDepositInfoModel, surfaces
                // as DAOException with the original as inner exception.
                throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении списка процедур с данными о депозитах.", ex);
            }
        }

        /// <summary>
        /// Builds one model from the current reader row. It returns null when the parsed deposit
        /// info has TransferInFavorOfAU false.
        /// </summary>
        private ProcedureDepositInfoModel ReadDepositInfoModel(IDataReader reader)
        {
            ProcedureDepositInfoModel model = new ProcedureDepositInfoModel();
            string json = null;
            OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit info = null;

            if (!reader.IsDBNull(reader.GetOrdinal("info_about_deposit")))
            {
                json = reader["info_about_deposit"].ToString();
            }

            // A NULL column gives json null, so ParseDepositInfo returns its default object. That
            // object has TransferInFavorOfAU true, so the row is kept.
            info = this.ParseDepositInfo(json);

            if (!info.TransferInFavorOfAU)
            {
                return null;
            }

            model.ManProcId = (Guid)reader["manproc_id"];
            if (!reader.IsDBNull(reader.GetOrdinal("is_deposit_actions_finished")))
            {
                info.IsDepositActionsFinished = (bool)reader["is_deposit_actions_finished"];
            }
            else
            {
                info.IsDepositActionsFinished = false;
            }

            string debtorName = null;
            if (!reader.IsDBNull(reader.GetOrdinal("d_name")))
            {
                debtorName = reader["d_name"].ToString();
            }

            string procedureShortName = null;
            if (!reader.IsDBNull(reader.GetOrdinal("p_shortname")))
            {
                procedureShortName = reader["p_shortname"].ToString();
            }
            DateTime? closeDate = null;
            if (!reader.IsDBNull(reader.GetOrdinal("procedure_finish")))
            {
                closeDate = (DateTime?)reader["procedure_finish"];
            }
            DateTime? continueDate = null;
            if (!reader.IsDBNull(reader.GetOrdinal("procedure_continue")))
            {
                closeDate = (DateTime?)reader["procedure_continue"];
            }

            // Cast without a DBNull check, so a NULL in closed throws. The exception is then
            // wrapped by GetProcedureDeposits.
            bool closed = (bool)reader["closed"];

            // Trim removes only outer spaces. Debtor "Name" with no short name gives "Name,", and
            // no debtor with short name "X" gives ", X".
            model.ProcedureName = (debtorName + ", " + procedureShortName).Trim();

            // DateTime.MinValue is used when no date was read. That sorts such rows last in the
            // descending order applied by GetProcedureDeposits.
            if (continueDate.HasValue || closeDate.HasValue)
                model.DateCloseProcedure = continueDate.HasValue ? continueDate.Value : closeDate.Value;
            else
                model.DateCloseProcedure = DateTime.MinValue;

            model.SumOnDeposit = info.TransferredToDeposit;
            model.IsReceived = info.IsReceived;
            model.IsClosed = closed;
            return model;
        }

        /// <summary>
        /// Returns null when no procedure has this id. A row whose column is NULL or empty yields
        /// the default object from ParseDepositInfo instead.
        /// </summary>
        public OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit GetDepositInfo(Guid manProcId, IDbTransaction transaction = null)
        {
            string sql = @"
SELECT info_about_deposit FROM ManagerProcedure WHERE manproc_id = @manproc_id";
            try
            {
                OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit info = null;

                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = transaction;

                    Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, manProcId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            string json = null;
                            if (!reader.IsDBNull(reader.GetOrdinal("info_about_deposit")))
                            {
                                json = reader["info_about_deposit"].ToString();
                            }
                            info = this.ParseDepositInfo(json);
                        }
                    }
                }
                return info;
            }
            catch (Exception ex)
            {
                throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении данных о депозите по процедуре.", ex);
            }
        }

        /// <summary>
        /// Shared by ReadDepositInfoModel and GetDepositInfo. An empty or missing value becomes a
        /// new object with TransferInFavorOfAU true and TransferredToDeposit 25000; anything else
        /// is deserialized by Newtonsoft.Json.
        /// </summary>
        private OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit ParseDepositInfo(string json)
        {
            OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit info = null;
            if (!string.IsNullOrEmpty(json))
            {
                info = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit>(json);
            }
            else
            {
                info = new OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit();
                info.TransferInFavorOfAU = true;
                info.TransferredToDeposit = 25000;
            }
            return info;
        }

        /// <summary>
        /// Writes only the JSON column. Passing null stores DB NULL, which later reads back through
        /// ParseDepositInfo as the default object rather than as null.
        /// </summary>
        public void UpdateDepositInfo(Guid manProcId, OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit depositInfo, IDbTransaction transaction = null)
        {
            string sql = @"
UPDATE ManagerProcedure SET
  info_about_deposit = @info_about_deposit
WHERE manproc_id = @manproc_id";
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = transaction;

                    if (depositInfo != null)
                    {
                        Common.AddTypedParameter(command, "@info_about_deposit", DbType.String, Newtonsoft.Json.JsonConvert.SerializeObject(depositInfo));
                    }
                    else
                    {
                        Common.AddTypedParameter(command, "@info_about_deposit", DbType.String, DBNull.Value);
                    }
                    Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, manProcId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new GARTARO.Data.CS.DAOException("Произошла ошибка при получении данных о депозите по процедуре.", ex);
            }
        }
    }
}
