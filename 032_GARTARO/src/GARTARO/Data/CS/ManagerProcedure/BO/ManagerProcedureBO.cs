/*
 * Writes financial-analysis data and the manager's proposal text into the ManagerProcedure row
 * identified by manproc_id. Every method uses the shared global connection and the same
 * transaction pattern. When no transaction is passed, the method begins a ReadCommitted one,
 * commits it after the update, and rolls it back on error. When a transaction is passed, the
 * command enlists in it and commit or rollback is left to the caller. Every failure is logged and
 * rethrown as a BOException that wraps the original exception.
 */
using OBVEVO.Data;
using OBVEVO.Domain.FA;
using log4net;
using System;
using System.Data;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.BO
{
    public class ManagerProcedureBO
    {
        /// <summary>
        /// One static logger is shared by every method of the class.
        /// </summary>
        public static ILog _log = LogManager.GetLogger(typeof(ManagerProcedureBO));

        public static void UpdateFAInfo(Guid manProcId, InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel info, IDbTransaction tr = null)
        {
            using (var command = DB.g_Connection.CreateCommand())
            {
                try
                {
                    // A transaction begun here is owned by this call; a caller-supplied one is
                    // never committed or rolled back here.
                    if (tr == null)
                    {
                        command.Transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        command.Transaction = tr;
                    }

                    // If no row matches the id, nothing changes and no error is raised, because
                    // the affected-row count is ignored.
                    command.CommandText = "UPDATE ManagerProcedure SET inventory_data = @inventory_data, estimate_data = @estimate_data, finanaliz_conducting_info = @finanaliz_conducting_info WHERE manproc_id = @manproc_id";
                    command.AddParameterWithValue("@inventory_data", info.InventoryProperty, DbType.String);
                    command.AddParameterWithValue("@estimate_data", info.PropertyValuation, DbType.String);
                    // The whole model is serialized with Json.NET, so the inventory and valuation
                    // texts are stored twice: in their own columns and inside this JSON.
                    command.AddParameterWithValue("@finanaliz_conducting_info", JsonConvert.SerializeObject(info), DbType.String);
                    command.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);

                    command.ExecuteNonQuery();

                    if (tr == null)
                    {
                        command.Transaction.Commit();
                    }
                }
                catch(Exception ex)
                {
                    if(tr == null)
                    {
                        // The null-conditional call covers a BeginTransaction that threw before a
                        // transaction was assigned.
                        command.Transaction?.Rollback();
                    }
                    _log.Error("Произошла ошибка при обновлении сведений о проведении анализа финансового состояния должника", ex);
                    throw new BOException("Произошла ошибка при обновлении сведений о проведении анализа финансового состояния должника", ex);
                }
            }
        }

        public static void UpdateFAInfoPhysical(Guid manProcId, InfoAboutFADebtorPhysicalModel info, IDbTransaction tr = null)
        {
            using (var command = DB.g_Connection.CreateCommand())
            {
                try
                {
                    if (tr == null)
                    {
                        command.Transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        command.Transaction = tr;
                    }

                    // For individuals, only the JSON column is written and the inventory and
                    // estimate columns are left untouched.
                    command.CommandText = "UPDATE ManagerProcedure SET finanaliz_conducting_info = @finanaliz_conducting_info WHERE manproc_id = @manproc_id";
                    command.AddParameterWithValue("@finanaliz_conducting_info", JsonConvert.SerializeObject(info), DbType.String);
                    command.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);

                    command.ExecuteNonQuery();

                    if (tr == null)
                    {
                        command.Transaction.Commit();
                    }
                }
                catch (Exception ex)
                {
                    if (tr == null)
                    {
                        command.Transaction?.Rollback();
                    }
                    _log.Error("Произошла ошибка при обновлении сведений о проведении анализа финансового состояния должника для ФЛ", ex);
                    throw new BOException("Произошла ошибка при обновлении сведений о проведении анализа финансового состояния должника для ФЛ", ex);
                }
            }
        }

        public static void UpdateSuggestionInfo(Guid manProcId, string suggestionText, IDbTransaction tr = null)
        {
            using (var command = DB.g_Connection.CreateCommand())
            {
                try
                {
                    if (tr == null)
                    {
                        command.Transaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        command.Transaction = tr;
                    }

                    // The proposal text is stored as given, with no trimming or validation.
                    command.CommandText = "Update ManagerProcedure Set suggestion_report = @suggestion_report where manproc_id = @manproc_id";
                    command.AddParameterWithValue("@suggestion_report", suggestionText, DbType.String);
                    command.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);

                    command.ExecuteNonQuery();

                    if (tr == null)
                    {
                        command.Transaction.Commit();
                    }
                }
                catch (Exception ex)
                {
                    if (tr == null)
                    {
                        command.Transaction?.Rollback();
                    }
                    _log.Error("Произошла ошибка при обновлении сведений о предложении ВУ", ex);
                    throw new BOException("Произошла ошибка при обновлении сведений о предложении ВУ", ex);
                }
            }
        }
    }
}
