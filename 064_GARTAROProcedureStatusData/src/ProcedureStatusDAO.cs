/*
 * Reads, saves and deletes the record describing how a manager procedure was finished, and keeps
 * the procedure's own status column in step with it. The public write methods each open a
 * connection, start one transaction and pass it to private helpers that each build and run one
 * parameterized command. The helpers log failures and rethrow, and the public method then rolls
 * the whole transaction back. Enum fields are stored as decimal strings and parsed back when read,
 * while unset dates are written as NULL. The read path joins the procedure, its contact and the
 * finish row into one model.
 */
using GARTARO.DBHelpers;
using GARTARO.ProcedureStatus.Interfaces;
using log4net;
using OBVEVO.Domain.ManagerProcedure;
using System;
using System.Data;
using System.Text;

namespace GARTARO.ProcedureStatus.Data
{
    /// <summary>
    /// Data слой для работы с данными о результатах завершения процедуры
    /// </summary>
    public class ProcedureStatusDAO : IProcedureStatusData
    {
        /// <summary>
        /// Shared logger for the helpers; their catch blocks log here before rethrowing, so the
        /// caller still receives the original exception.
        /// </summary>
        private ILog                           _log = LogManager.GetLogger(typeof(ProcedureStatusDAO));

        /// <summary>
        /// Получить модель для описания данных о результатах завершения процедуры по ID
        /// </summary>
        /// <param name="manProcId"> Идентификатор процедуры </param>
        /// <returns>
        /// Модель для описания данных о результатах завершения процедуры
        /// </returns>
        public ManagerProcedureFinishModel GetManagerProcedureFinishById(Guid manProcId)
        {
            // Stays null when no ManagerProcedure row has this id; because of the LEFT JOINs, a
            // procedure without a finish row still yields one row, with NULL finish columns.
            ManagerProcedureFinishModel returnModel = null;

            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (var command = conn.CreateCommand())
                {
                    try
                    {
                        StringBuilder strCommand = new StringBuilder();

                        // The id is taken from MP under an alias because MPF.* also brings a
                        // manproc_id column, which is NULL when no finish row exists; the reader
                        // maps only manager_procedure_id, so the id is set even then. The
                        // contact's last name is aliased procedure_court and later serves as a
                        // fallback court name.
                        strCommand.AppendLine("SELECT  MP.procedure_status, MP.manproc_id as manager_procedure_id, MPF.*, C.lastname as procedure_court");
                        // The parentheses around the first join follow the MS Access syntax for
                        // chaining more than one join, and IsProcedureFinishExist shows that this
                        // class must work with MS Access.
                        strCommand.AppendLine("FROM (ManagerProcedure as MP");
                        strCommand.AppendLine("LEFT JOIN Contact AS C ON MP.contact_id = C.contact_id)");
                        strCommand.AppendLine("LEFT JOIN ManagerProcedureFinish AS MPF ON MP.manproc_id = MPF.manproc_id");
                        strCommand.AppendLine("WHERE MP.manproc_id = @manproc_id");

                        command.CommandText = strCommand.ToString();
                        DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);

                        using (var dataReader = command.ExecuteReader())
                        {
                            // If several finish rows matched, each read replaces the model and the
                            // last row wins.
                            while (dataReader.Read())
                            {
                                returnModel = ReadAsManagerProcedureFinishModel(dataReader);
                            }
                        }                        
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Произошла ошибка при получении данных по завершениею процедуры", ex);
                        throw;
                    }
                }
            }

            return returnModel;
        }

        /// <summary>
        /// Добавить данные о завершении процедуры и обновить статус процедуры
        /// </summary>
        /// <param name="model"> Данные о результате завершенния процедуры </param>
        public void CreateOrUpdateProcedureFinish(ManagerProcedureFinishModel model)
        {
            // The existence check, the insert or update, and the status change all run on this one
            // transaction, so the finish row and procedure_status are committed or rolled back
            // together.
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (var transaction = conn.BeginTransaction())
                {
                    try
                    {
                        // Choosing between insert and update here means a second call for the same
                        // procedure updates the existing row instead of inserting another one.
                        if (this.IsProcedureFinishExist(model.ManProcId, transaction))
                        {
                            UpdateProcedureFinish(model, transaction);
                        }
                        else
                        {
                            CreateProcedureFinish(model, transaction);
                        }
                        
                        // Runs after the finish row is written, so the status stored on the
                        // procedure matches the outcome that was just saved.
                        UpdateManagerProcedureStatus(model.ManProcId, model.ProcedureFinishStatus, transaction);

                        transaction.Commit();
                    }
                    catch (Exception)
                    {
                        // The helpers have already logged the error; rollback undoes any earlier
                        // command in this transaction before the exception is rethrown unchanged.
                        transaction.Rollback();
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Inserts a new finish row on the caller's transaction. Parameters are added in the same
        /// order as their placeholders appear in the SQL, because an MS Access provider binds
        /// parameters by position rather than by name.
        /// </summary>
        private void CreateProcedureFinish(ManagerProcedureFinishModel model, IDbTransaction tr)
        {
            using (var command = tr.Connection.CreateCommand())
            {
                try
                {
                    StringBuilder strCommand = new StringBuilder();

                    strCommand.AppendLine("INSERT INTO ManagerProcedureFinish(manproc_id, court_act, court_date, court_name, resolution_date, release_type, release_text, definition_type)");
                    strCommand.AppendLine("VALUES (@manproc_id, @court_act, @court_date, @court_name, @resolution_date, @release_type, @release_text, @definition_type);");

                    command.CommandText = strCommand.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, model.ManProcId);
                    // The "D" format writes the enum as its underlying integer, so a value of 2 is
                    // stored as the string "2"; ReadAsManagerProcedureFinishModel turns it back
                    // with int.Parse.
                    DBCommandsHelper.AddParameterWithValue(command, "@court_act", DbType.String, model.CourtAct.ToString("D"));

                    // A DateTime left at its default value is written as NULL. The reader skips
                    // NULL columns, so such a date comes back as the default value again.
                    if (model.CourtDate != default(DateTime))
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@court_date", DbType.DateTime, model.CourtDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@court_date", DbType.DateTime, DBNull.Value);
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@court_name", DbType.String, model.CourtName);

                    if (model.ResolutionDate != default(DateTime))
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@resolution_date", DbType.DateTime, model.ResolutionDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@resolution_date", DbType.DateTime, DBNull.Value);
                    }

                    // Completed fills the release columns and nulls definition_type. ProductionFinished does the
                    // reverse. Because the update writes the same columns, changing the outcome
                    // also clears the values left over from the previous one.
                    if (model.ProcedureFinishStatus == ProcedureFinishStatus.Completed)
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@release_type", DbType.String, model.ReleaseType.ToString("D"));
                        DBCommandsHelper.AddParameterWithValue(command, "@release_text", DbType.String, model.ReleaseText);
                        DBCommandsHelper.AddParameterWithValue(command, "@definition_type", DbType.String, DBNull.Value);
                    }
                    else if (model.ProcedureFinishStatus == ProcedureFinishStatus.ProductionFinished)
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@release_type", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(command, "@release_text", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(command, "@definition_type", DbType.String, model.Definition.ToString("D"));
                    }

                    // ADO.NET providers require a command on a connection with a pending
                    // transaction to be given that transaction before it executes.
                    command.Transaction = tr;
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при создании записи о завершении процедуры", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Rewrites every column of the existing finish row for this procedure, with the same
        /// column set and the same NULL handling as the insert, so both paths leave the row in the
        /// same state.
        /// </summary>
        private void UpdateProcedureFinish(ManagerProcedureFinishModel model, IDbTransaction tr)
        {
            using (var command = tr.Connection.CreateCommand())
            {
                try
                {
                    StringBuilder strCommand = new StringBuilder();

                    strCommand.AppendLine("UPDATE ManagerProcedureFinish SET court_act = @court_act, court_date = @court_date, court_name = @court_name, resolution_date = @resolution_date,");
                    strCommand.AppendLine("release_type = @release_type, release_text = @release_text, definition_type = @definition_type");
                    strCommand.AppendLine("WHERE manproc_id = @manproc_id");

                    command.CommandText = strCommand.ToString();
                    
                    DBCommandsHelper.AddParameterWithValue(command, "@court_act", DbType.String, model.CourtAct.ToString("D"));

                    if (model.CourtDate != default(DateTime))
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@court_date", DbType.DateTime, model.CourtDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@court_date", DbType.DateTime, DBNull.Value);
                    }

                    DBCommandsHelper.AddParameterWithValue(command, "@court_name", DbType.String, model.CourtName);

                    if (model.ResolutionDate != default(DateTime))
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@resolution_date", DbType.DateTime, model.ResolutionDate);
                    }
                    else
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@resolution_date", DbType.DateTime, DBNull.Value);
                    }

                    if (model.ProcedureFinishStatus == ProcedureFinishStatus.Completed)
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@release_type", DbType.String, model.ReleaseType.ToString("D"));
                        DBCommandsHelper.AddParameterWithValue(command, "@release_text", DbType.String, model.ReleaseText);
                        DBCommandsHelper.AddParameterWithValue(command, "@definition_type", DbType.String, DBNull.Value);
                    }
                    else if (model.ProcedureFinishStatus == ProcedureFinishStatus.ProductionFinished)
                    {
                        DBCommandsHelper.AddParameterWithValue(command, "@release_type", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(command, "@release_text", DbType.String, DBNull.Value);
                        DBCommandsHelper.AddParameterWithValue(command, "@definition_type", DbType.String, model.Definition.ToString("D"));
                    }

                    // Added last because @manproc_id appears last in the SQL, in the WHERE clause;
                    // with positional binding, adding it earlier would shift every value into the
                    // wrong placeholder.
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, model.ManProcId);

                    command.Transaction = tr;
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при обновлении данных о завершении процедуры", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Stores the finish status on the procedure row itself. GetManagerProcedureFinishById
        /// reads it back with GetInt16 as the procedure_status column.
        /// </summary>
        private void UpdateManagerProcedureStatus(Guid manProcId, ProcedureFinishStatus status, IDbTransaction tr)
        {
            using (var command = tr.Connection.CreateCommand())
            {
                try
                {
                    command.CommandText = "UPDATE ManagerProcedure SET procedure_status = @procedure_status WHERE manproc_id = @manproc_id";
                    // The value is cast to int while the parameter is declared Int16, which
                    // matches the GetInt16 call used when the column is read back.
                    DBCommandsHelper.AddParameterWithValue(command, "@procedure_status", DbType.Int16, (int)status);
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);
                    command.Transaction = tr;
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при обновлении статуса у процедуры", ex);
                    throw;
                }
            }
        }


        /// <summary>
        /// Удалить данные о завершении процедуры и обновить статус процедуры
        /// </summary>
        /// <param name="manProcId"> Идентификатор процедуры </param>
        public void DeleteProcedureFinishAndUpdateManagerProcedure(Guid manProcId)
        {
            // Both commands share one transaction, so this method either removes the finish row
            // and marks the procedure Active, or changes neither.
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (var transaction = conn.BeginTransaction())
                {
                    try
                    {
                        this.DeleteFromManagerProcedureFinish(manProcId, transaction);
                        // Deleting the finish row and returning the status to Active are
                        // committed together. If no finish row exists, the delete affects nothing
                        // and the status is still reset.
                        this.UpdateManagerProcedureStatus(manProcId, ProcedureFinishStatus.Active, transaction);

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
        /// Static variant that deletes the finish row on a transaction supplied by the caller,
        /// without logging. It leaves procedure_status unchanged, so a caller that needs the status
        /// reset must do that itself on the same transaction.
        /// </summary>
        public static void DeleteManagerProcedureFinish(Guid manProcId, IDbTransaction tr)
        {
            using (var command = tr.Connection.CreateCommand())
            {
                command.CommandText = "DELETE FROM ManagerProcedureFinish WHERE manproc_id = @manproc_id";
                DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);
                command.Transaction = tr;
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes every finish row for the procedure; affecting zero rows is not treated as an
        /// error.
        /// </summary>
        private void DeleteFromManagerProcedureFinish(Guid manProcId, IDbTransaction tr)
        {
            using (var command = tr.Connection.CreateCommand())
            {
                try
                {
                    command.CommandText = "DELETE FROM ManagerProcedureFinish WHERE manproc_id = @manproc_id";
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);
                    command.Transaction = tr;
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при попытке удалить данные о завершении процедуры", ex);
                    throw;
                }

            }
        }

        /// <summary>
        /// Runs on the caller's transaction, so the check sees the same state as the insert or
        /// update that follows. It has no catch block of its own: an error goes straight to
        /// CreateOrUpdateProcedureFinish, which rolls back without a log entry from this step.
        /// </summary>
        private bool IsProcedureFinishExist(Guid manProcId, IDbTransaction tr)
        {
            bool isProcedureFinishExist;

            using (var command = tr.Connection.CreateCommand())
            {
                // MS Access has no LIMIT clause and uses TOP instead; every other connection gets
                // the LIMIT form.
                if (DBCommandsHelper.IsMSAccess(tr.Connection))
                {
                    command.CommandText = "SELECT TOP 1 *  FROM ManagerProcedureFinish WHERE manproc_id = @manproc_id";
                }
                else
                {
                    command.CommandText = "SELECT * FROM ManagerProcedureFinish WHERE manproc_id = @manproc_id LIMIT 1";
                }
                
                DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manProcId);

                command.Transaction = tr;

                // ExecuteScalar returns null when the query yields no rows, so any other result is
                // taken to mean that a finish row exists.
                isProcedureFinishExist = command.ExecuteScalar() != null;
            }

            return isProcedureFinishExist;
        }

        /// <summary>
        /// Maps columns by name rather than by position, so the column order produced by MPF.* does
        /// not matter. NULL columns are skipped and leave the model's default values. Columns with
        /// unlisted names, including the duplicate manproc_id from MPF, fall through to the default
        /// case.
        /// </summary>
        private ManagerProcedureFinishModel ReadAsManagerProcedureFinishModel(IDataReader reader)
        {
            ManagerProcedureFinishModel returnModel = new ManagerProcedureFinishModel();
            
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "manager_procedure_id":
                            returnModel.ManProcId = reader.GetGuid(i);
                            break;

                        case "procedure_status":
                            // The status comes from the procedure row, not from the finish row, so
                            // a procedure without a finish row still reports its current status.
                            returnModel.ProcedureFinishStatus = (ProcedureFinishStatus)reader.GetInt16(i);
                            break;

                        case "court_act":
                            // Reverses the ToString("D") used when saving: the string "2" parses
                            // to 2 and is cast to the enum. A non-numeric string would make
                            // int.Parse throw.
                            returnModel.CourtAct = (CourtAct)(int.Parse(reader.GetString(i)));
                            break;

                        case "court_date":
                            returnModel.CourtDate = reader.GetDateTime(i);
                            break;

                        case "court_name":
                            returnModel.CourtName = reader.GetString(i);
                            break;

                        case "resolution_date":
                            returnModel.ResolutionDate = reader.GetDateTime(i);
                            break;

                        case "release_type":
                            returnModel.ReleaseType = (ReleaseType)(int.Parse(reader.GetString(i)));
                            break;

                        case "release_text":
                            returnModel.ReleaseText = reader.GetString(i);
                            break;

                        case "definition_type":
                            returnModel.Definition = (Definition)(int.Parse(reader.GetString(i)));
                            break;

                        case "procedure_court":
                            returnModel.ProcedureCourtName = reader.GetString(i);
                            break;

                        default:
                            break;
                    }
                }
            }

            // When the finish row has no court name, the last name of the procedure's contact is
            // used. For example, a NULL court_name together with a contact last name gives a
            // CourtName equal to that last name.
            if (string.IsNullOrEmpty(returnModel.CourtName))
            {
                returnModel.CourtName = returnModel.ProcedureCourtName;
            }             

            return returnModel;
        }
    }
}
