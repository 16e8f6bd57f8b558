/*
 * Stores and reads the finish state of a manager procedure: court act details, dates and release
 * or definition data live in BankruptcyManProcList, and the procedure's status lives in
 * BankruptcyManProc. Reads join the list row to tblFirrmsSingl and map the result columns onto a
 * ManagerProcedureFinishModel by column name. Saving and reopening each open their own connection
 * and transaction, and the private helpers they call all enlist in that transaction. The list row
 * and the status are committed together; otherwise everything is rolled back and the exception is
 * rethrown. Enum values are stored as decimal strings in the list table and as an integer status
 * in the procedure table.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using log4net;
using OBVEVO.Domain.ManagerProcedure;
using App.DocumentScanning;

namespace App.Browser
{
    /// <summary>
    /// The explicit interface members at the end forward to the public methods, so interface
    /// callers and direct callers run the same logic.
    /// </summary>
    public class ManagerProcedureFinishRepository : IProcedureFinishRepository
    {
        /// <summary>
        /// Shared by every method except the static delete and the existence check, which let
        /// exceptions pass through without logging.
        /// </summary>
        private ILog logger = LogManager.GetLogger(typeof(ManagerProcedureFinishRepository));
        public ManagerProcedureFinishRepository()
        {
        }

        /// <summary>
        /// Returns null when no list row exists for the id. If several rows match, each one is
        /// mapped in turn and only the last is kept.
        /// </summary>
        public ManagerProcedureFinishModel GetFinishModel(Guid manProcId)
        {
            ManagerProcedureFinishModel result = null;

            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    try
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.AppendLine("SELECT A.[ManProcId],A.[ProcedureFinishStatus],A.[CourtAct],A.[CourtDate], A.[CourtName],A.[ResolutionDate]");
                        sb.AppendLine(",A.[ReleaseType],A.[ReleaseText],A.[Definition]");
                        sb.AppendLine(",B.[Name] AS ProcedureCourtName");
                        sb.AppendLine("FROM[dbo].[BankruptcyManProcList] A");
                        // The LEFT JOIN keeps the list row even when ProcedureCourt matches no
                        // firm; ProcedureCourtName is then NULL, and PopulateModel skips it.
                        sb.AppendLine("LEFT JOIN[dbo].[tblFirrmsSingl] B ON A.ProcedureCourt = B.[Id] WHERE ManProcId = @ManProcId");

                        cmd.CommandText = sb.ToString();
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, manProcId);
                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                result = PopulateModel(reader);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Logs and rethrows, so callers still see the original exception.
                        logger.Error(@"Ошибка загрузки состояния управляющего для конкурсного производства", ex);
                        throw;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Upserts the list row and then writes the status, in one transaction on a fresh
        /// connection.
        /// </summary>
        public void SaveFinish(ManagerProcedureFinishModel model)
        {
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        // The existence check runs inside the same transaction, so it sees the
                        // same data the following insert or update writes to.
                        if (ExistBankruptcyManProcCourtItem(model.ManProcId, transaction))
                        {
                            UpdateBankruptcyManProcCourtItem(model, transaction);
                        }
                        else
                        {
                            InsertBankruptcyManProcCourtItem(model, transaction);
                        }
                        // The status goes to BankruptcyManProc.StatusId, not to the list row. The
                        // insert and update below do not write a ProcedureFinishStatus column.
                        UpdateStatus(model.ManProcId, model.ProcedureFinishStatus, transaction);
                        transaction.Commit();
                    }
                    catch (Exception)
                    {
                        // Undoes the list-row change if the status update fails, so the two tables
                        // are never left half-written by this method.
                        transaction.Rollback();
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// The transaction parameter supplies both the connection and the transaction the command
        /// joins. The caller commits or rolls back.
        /// </summary>
        private void InsertBankruptcyManProcCourtItem(ManagerProcedureFinishModel model, IDbTransaction procedure)
        {
            using (IDbCommand cmd = procedure.Connection.CreateCommand())
            {
                try
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("INSERT INTO[dbo].[BankruptcyManProcList] ([ManProcId],[CourtAct],[CourtDate],[CourtName],[ResolutionDate],[ReleaseType],[ReleaseText],[Definition])");
                    sb.AppendLine("VALUES (@ManProcId,@CourtAct,@CourtDate,@CourtName,@ResolutionDate,@ReleaseType,@ReleaseText,@Definition)");

                    cmd.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, model.ManProcId);
                    // Enums are written as their numeric form: ToString("D") turns a value of 2
                    // into "2". PopulateModel reverses this with int.Parse.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@CourtAct", DbType.String, model.CourtAct.ToString("D"));
                    // DateTime.MinValue is treated as "no date" and stored as NULL. On reading, a
                    // NULL column leaves the date as the new model set it.
                    if (model.CourtDate != DateTime.MinValue)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@CourtDate", DbType.DateTime, model.CourtDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@CourtDate", DbType.DateTime, DBNull.Value);
                    }
                    DBCommandsHelper.AddParameterWithValue(cmd, "@CourtName", DbType.String, model.CourtName);
                    if (model.ResolutionDate != DateTime.MinValue)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ResolutionDate", DbType.DateTime, model.ResolutionDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ResolutionDate", DbType.DateTime, DBNull.Value);
                    }
                    // Completed keeps the release type and text and clears Definition.
                    // ProductionFinished does the reverse. The three release and definition
                    // parameters are bound only for these two statuses.
                    if (model.ProcedureFinishStatus == ProcedureFinishStatus.Completed)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseType", DbType.String, model.ReleaseType.ToString("D"));
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseText", DbType.String, model.ReleaseText);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@Definition", DbType.String, DBNull.Value);
                    }
                    else if (model.ProcedureFinishStatus == ProcedureFinishStatus.ProductionFinished)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseType", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseText", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@Definition", DbType.String, model.Definition.ToString("D"));
                    }

                    // The command must be attached to the transaction explicitly, or it would run
                    // outside the open transaction on the same connection.
                    cmd.Transaction = procedure;
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    logger.Error(@"Ошибка создания состояния управляющего", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Overwrites every detail column of the existing row for this procedure. Release and
        /// definition columns follow the same status rule as the insert.
        /// </summary>
        private void UpdateBankruptcyManProcCourtItem(ManagerProcedureFinishModel model, IDbTransaction procedure)
        {
            using (IDbCommand cmd = procedure.Connection.CreateCommand())
            {
                try
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("UPDATE [dbo].[BankruptcyManProcList] SET [CourtAct]=@CourtAct, [CourtDate]=@CourtDate,");
                    sb.AppendLine("[CourtName]=@CourtName,[ResolutionDate]=@ResolutionDate,[ReleaseType]=@ReleaseType,");
                    sb.AppendLine("[ReleaseText]=@ReleaseText,[Definition]=@Definition WHERE [ManProcId] = @ManProcId");

                    cmd.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(cmd, "@CourtAct", DbType.String, model.CourtAct.ToString("D"));
                    if (model.CourtDate != DateTime.MinValue)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@CourtDate", DbType.DateTime, model.CourtDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@CourtDate", DbType.DateTime, DBNull.Value);
                    }
                    DBCommandsHelper.AddParameterWithValue(cmd, "@CourtName", DbType.String, model.CourtName);
                    if (model.ResolutionDate != DateTime.MinValue)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ResolutionDate", DbType.DateTime, model.ResolutionDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ResolutionDate", DbType.DateTime, DBNull.Value);
                    }
                    if (model.ProcedureFinishStatus == ProcedureFinishStatus.Completed)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseType", DbType.String, model.ReleaseType.ToString("D"));
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseText", DbType.String, model.ReleaseText);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@Definition", DbType.String, DBNull.Value);
                    }
                    else if (model.ProcedureFinishStatus == ProcedureFinishStatus.ProductionFinished)
                    {
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseType", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@ReleaseText", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(cmd, "@Definition", DbType.String, model.Definition.ToString("D"));
                    }
                    // ManProcId is bound after the SET values; its value feeds only the WHERE
                    // clause.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, model.ManProcId);
                    cmd.Transaction = procedure;
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    logger.Error(@"Ошибка обновления состояния управляющего", ex);
                    throw;
                }
            }
        }
        /// <summary>
        /// Stores the status as its underlying integer; for example, a member with value 1 is
        /// written as 1. The DbType is Int16, so the enum values must fit that range.
        /// </summary>
        private void UpdateStatus(Guid manProcId, ProcedureFinishStatus status, IDbTransaction procedure)
        {
            using (IDbCommand cmd = procedure.Connection.CreateCommand())
            {
                try
                {
                    cmd.CommandText = @"UPDATE [dbo].[BankruptcyManProc] SET [StatusId]=@StatusId WHERE [Id] = @ManProcId";
                    DBCommandsHelper.AddParameterWithValue(cmd, "@StatusId", DbType.Int16, (int)status);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, manProcId);
                    cmd.Transaction = procedure;
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    logger.Error(@"Ошибка обновление состояния управляющего для конкурсного производства", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Reverses a finish by deleting the list row and setting the status back to Active, both
        /// in one transaction. A missing list row is not an error, because the delete simply
        /// affects nothing.
        /// </summary>
        public void Reopen(Guid manProcId)
        {
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbTransaction transaction = connection.BeginTransaction())
                {
                    try
                    {
                        // Deleting first means that if the status update then fails, the rollback
                        // restores the row too.
                        DeleteManProcFinish(manProcId, transaction);
                        UpdateStatus(manProcId, ProcedureFinishStatus.Active, transaction);
                        transaction.Commit();
                    }
                    catch (Exception)
                    {
                        transaction.Rollback();
                        throw;
                    }
                }
            }
        }
        /// <summary>
        /// Used only by Reopen. It differs from DeleteFinishDetailsInTx only in logging the error
        /// before rethrowing.
        /// </summary>
        private void DeleteManProcFinish(Guid manProcId, IDbTransaction procedure)
        {
            using (IDbCommand cmd = procedure.Connection.CreateCommand())
            {
                try
                {
                    cmd.CommandText = @"DELETE FROM [dbo].[BankruptcyManProcList] WHERE [ManProcId] = @ManProcId";
                    DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, manProcId);
                    cmd.Transaction = procedure;
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    logger.Error(@"Ошибка удаления состояния управляющего", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// True when at least one list row exists for the id. ExecuteScalar returns null when the
        /// query yields no rows.
        /// </summary>
        private bool ExistBankruptcyManProcCourtItem(Guid manProcId, IDbTransaction transaction)
        {
            using (IDbCommand cmd = transaction.Connection.CreateCommand())
            {
                // The row limit is written differently per provider: TOP 1 when the connection is
                // MS Access, LIMIT 1 otherwise.
                if (DBCommandsHelper.IsMSAccess(transaction.Connection))
                {
                    cmd.CommandText = @"SELECT Top 1 [ManProcId] FROM [dbo].[BankruptcyManProcList] WHERE [ManProcId] = @ManProcId";
                }
                else
                {
                    cmd.CommandText = @"SELECT [ManProcId] FROM [dbo].[BankruptcyManProcList] WHERE [ManProcId] = @ManProcId LIMIT 1";
                }
                DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, manProcId);
                cmd.Transaction = transaction;
                return cmd.ExecuteScalar() != null;
            }
        }

        /// <summary>
        /// Maps columns by name rather than position, so extra or missing columns in the SELECT are
        /// ignored. NULL columns are skipped entirely, and their properties keep the model's
        /// initial values.
        /// </summary>
        private ManagerProcedureFinishModel PopulateModel(IDataReader reader)
        {
            ManagerProcedureFinishModel result = new ManagerProcedureFinishModel();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!(reader.IsDBNull(i)))
                {
                    string columnName = reader.GetName(i);
                    switch (columnName)
                    {
                        case "ManProcId":
                            result.ManProcId = reader.GetGuid(i);
                            break;
                        case "ProcedureFinishStatus":
                            // The status column is read as a 16-bit integer and cast straight to
                            // the enum, with no range check.
                            result.ProcedureFinishStatus = (ProcedureFinishStatus)reader.GetInt16(i);
                            break;
                        case "CourtAct":
                            // CourtAct, ReleaseType and Definition are stored as strings. A
                            // non-numeric value makes int.Parse throw, and GetFinishModel logs and
                            // rethrows it.
                            result.CourtAct = (CourtAct)int.Parse(reader.GetString(i));
                            break;
                        case "CourtDate":
                            result.CourtDate = reader.GetDateTime(i);
                            break;
                        case "CourtName":
                            result.CourtName = reader.GetString(i);
                            break;
                        case "ResolutionDate":
                            result.ResolutionDate = reader.GetDateTime(i);
                            break;
                        case "ReleaseType":
                            result.ReleaseType = (ReleaseType)int.Parse(reader.GetString(i));
                            break;
                        case "ReleaseText":
                            result.ReleaseText = reader.GetString(i);
                            break;
                        case "Definition":
                            result.Definition = (Definition)int.Parse(reader.GetString(i));
                            break;
                        case "ProcedureCourtName":
                            result.ProcedureCourtName = reader.GetString(i);
                            break;
                    }
                }
            }
            // A row without its own court name falls back to the joined firm name. If both are
            // empty, CourtName stays null or empty.
            if (string.IsNullOrEmpty(result.CourtName))
            {
                result.CourtName = result.ProcedureCourtName;
            }
            return result;
        }

        /// <summary>
        /// Static variant for callers that already own a transaction. The caller must commit it,
        /// and exceptions are not logged here.
        /// </summary>
        public static void DeleteFinishDetailsInTx(Guid manProcId, IDbTransaction procedure)
        {
            using (IDbCommand cmd = procedure.Connection.CreateCommand())
            {
                cmd.CommandText = @"DELETE FROM [dbo].[BankruptcyManProcList] WHERE [ManProcId] = @ManProcId";
                DBCommandsHelper.AddParameterWithValue(cmd, "@ManProcId", DbType.Guid, manProcId);
                cmd.Transaction = procedure;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Lookup through the interface; returns null when no finish data exists.
        /// </summary>
        ManagerProcedureFinishModel IProcedureFinishRepository.FindFinishModel(Guid manProcId)
        {
            return GetFinishModel(manProcId);
        }

        void IProcedureFinishRepository.SaveFinishModel(ManagerProcedureFinishModel model)
        {
            SaveFinish(model);
        }

        /// <summary>
        /// Removing through the interface is the same as Reopen, so it also resets the procedure
        /// status to Active.
        /// </summary>
        void IProcedureFinishRepository.RemoveFinishModel(Guid manProcId)
        {
            Reopen(manProcId);
        }
    }
}
