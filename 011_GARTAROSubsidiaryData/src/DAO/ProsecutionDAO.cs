/*
 * Reads and writes prosecution data for one managed procedure over a single shared IDbConnection.
 * That data is the Prosecution row, its links to violations (ProsecutionViolation) and to control
 * persons (ProsecutionControlPerson), a text column on ManagerProcedure, and aggregate totals.
 * Public methods either run one command straight on Connection, or open a ReadCommitted
 * transaction, call private helpers that enlist their commands in it, commit, and on failure roll
 * back and rethrow. Typed DataSets move in and out through adapters from
 * DBCommandsHelper.GetAdapter, each mapped from "Table" to the DataSet's table name.
 * CopyProsecutionsToNewProcedure instead runs inside a caller-owned transaction and chains
 * old-to-new id maps between its steps.
 */
using GARTARO.DBHelpers;
using GARTARO.DBHelpers.Controllers;
using GARTARO.Subsidiary.Data.Datasets;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;


namespace GARTARO.Subsidiary.Data.DAO
{
    /// <summary>
    /// Keeps no state besides the connection, so every call builds its own commands and SQL text.
    /// </summary>
    internal class ProsecutionDAO
    {
        /// <summary>
        /// Shared by every method; commands are created from it, so any transaction passed to a
        /// helper is expected to belong to this same connection.
        /// </summary>
        internal IDbConnection Connection { get; private set; }

        /// <summary>
        /// Stores the connection as given, without opening or checking it; the caller owns its
        /// lifetime and must have it open before any method that executes or begins a transaction.
        /// </summary>
        public ProsecutionDAO(IDbConnection conn)
        {
            Connection = conn;
        }

        /// <summary>
        /// Returns the ManagerProcedure.subsidiary value for the procedure as text, or an empty
        /// string when DBCommandsHelper.IsDbNull reports no value. Runs without a transaction.
        /// </summary>
        public string GetAllOldProsecution(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT subsidiary FROM ManagerProcedure ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    // The Guid goes in as a parameter rather than into the SQL text, so the
                    // statement text stays fixed for every id.
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    object value = command.ExecuteScalar();
                    if (!DBCommandsHelper.IsDbNull(value))
                        return value.ToString();
                    else
                        return string.Empty;
                }
            }
            catch (Exception e)
            {
                // Any failure, including connection errors, is rethrown as ApplicationException
                // with the original kept as the inner exception.
                throw new ApplicationException("Произошла ошибка при получении информации о старых привлечённых лицах", e);
            }
        }

        /// <summary>
        /// Overwrites the subsidiary text of one ManagerProcedure row inside its own ReadCommitted
        /// transaction. If no row has that manproc_id the UPDATE touches nothing and still commits
        /// without error.
        /// </summary>
        public void SetOldProsecution(Guid manprocId, string prosecutionJson)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE ManagerProcedure SET subsidiary = @subsidiary ");
            sb.Append("WHERE manproc_id = @manproc_id");

            IDbTransaction tr = null;
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, "@subsidiary", DbType.String, prosecutionJson);
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    // The transaction starts only after the command and its parameters are ready,
                    // so a failure while building leaves tr null and the catch skips Rollback.
                    tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    // The command must be enlisted before it executes; the connection now has a
                    // pending local transaction.
                    command.Transaction = tr;

                    command.ExecuteNonQuery();

                    tr.Commit();
                }
            }
            catch (Exception e)
            {
                // tr stays null when BeginTransaction itself failed, and then there is nothing to
                // roll back.
                if (tr != null)
                    tr.Rollback();

                throw new ApplicationException("Произошла ошибка при изменении информации о старых привлечённых лицах", e);
            }
        }

        /// <summary>
        /// Returns the number of distinct linked control persons and the total claim sum for the
        /// procedure. Both queries run in one ReadCommitted transaction on this connection, which
        /// is committed even though nothing is written. Any failure rolls back and is rethrown as
        /// ApplicationException, so a TotalInfo is only returned after a successful commit.
        /// </summary>
        public TotalInfo GetProsecutionTotals(Guid manprocId)
        {
            int count = 0;
            decimal sum = 0;

            IDbTransaction tr = null;
            try
            {
                // Both helpers create their commands from tr.Connection and enlist them in tr, so
                // the order count-then-sum has no effect on the result.
                tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                count = GetProsecutionControlPersonTotalCount(manprocId, tr);
                sum = GetProsecutionControlPersonTotalSum(manprocId, tr);

                // Committing ends the read-only transaction so the connection can begin another
                // one later.
                tr.Commit();
            }
            catch (Exception e)
            {
                if (tr != null)
                    tr.Rollback();

                throw new ApplicationException("Произошла ошибка при получении размера субсидиарной ответственности и количества привлечённых лиц", e);
            }

            return new TotalInfo { Count = count, Sum = sum };
        }

        /// <summary>
        /// Counts control persons of the procedure that have at least one ProsecutionControlPerson
        /// link, each person once. The subquery groups by control_person_id, and the outer join
        /// back to ControlPerson counts those groups. Example: person 5 linked to prosecutions 1
        /// and 2 and person 7 linked to 1 give subquery rows {5, 7}, so the count is 2, not 3.
        /// </summary>
        private int GetProsecutionControlPersonTotalCount(Guid manprocId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT COUNT(*) FROM ControlPerson CP ");
            sb.AppendLine("INNER JOIN (");
            sb.AppendLine("  SELECT CP.control_person_id FROM ProsecutionControlPerson PCP ");
            sb.AppendLine("  INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id ");
            sb.AppendLine("  WHERE CP.manproc_id = @manproc_id ");
            sb.AppendLine("  GROUP BY CP.control_person_id) SUB ");
            sb.Append("ON SUB.control_person_id = CP.control_person_id");

            using (IDbCommand command = tr.Connection.CreateCommand())
            {
                command.CommandText = sb.ToString();
                command.Transaction = tr;
                DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                object resultObj = command.ExecuteScalar();
                // COUNT(*) yields 0 rather than NULL on no rows; the guard still maps a null or
                // DBNull result to 0.
                if (resultObj != DBNull.Value && resultObj != null)
                    return Convert.ToInt32(resultObj);
                else
                    return 0;
            }
        }

        /// <summary>
        /// Sums claim_sum over the distinct prosecutions linked to any control person of the
        /// procedure. The subquery groups by prosecution_id so a prosecution with several linked
        /// persons is summed once. Example: prosecution 1 (claim 100) linked to persons 5 and 7,
        /// and prosecution 2 (claim 50) linked to 5, give subquery {1, 2} and a sum of 150 instead
        /// of 250.
        /// </summary>
        private decimal GetProsecutionControlPersonTotalSum(Guid manprocId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT SUM(P.claim_sum) FROM Prosecution P ");
            sb.AppendLine("INNER JOIN (");
            sb.AppendLine("  SELECT P.prosecution_id FROM (ProsecutionControlPerson PCP ");
            sb.AppendLine("  INNER JOIN Prosecution P ON P.prosecution_id = PCP.prosecution_id) ");
            sb.AppendLine("  INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id ");
            sb.AppendLine("  WHERE CP.manproc_id = @manproc_id ");
            sb.AppendLine("  GROUP BY P.prosecution_id) SUB ");
            sb.Append("ON SUB.prosecution_id = P.prosecution_id");

            using (IDbCommand command = tr.Connection.CreateCommand())
            {
                command.CommandText = sb.ToString();
                command.Transaction = tr;
                DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                object resultObj = command.ExecuteScalar();
                // SUM returns NULL when no prosecution matches; that case is mapped to 0.
                if (resultObj != DBNull.Value && resultObj != null)
                    return Convert.ToDecimal(resultObj);
                else
                    return 0;
            }
        }

        /// <summary>
        /// Loads prosecutions linked to the procedure's control persons into a new ProsecutionDS.
        /// The join yields one row per link, so a prosecution linked to two persons comes back
        /// twice, each row carrying that link's person in the extra column _control_person_id.
        /// </summary>
        public ProsecutionDS GetAllProsecutions(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT PR.*, PCP.control_person_id as _control_person_id FROM (Prosecution PR ");
            sb.Append("INNER JOIN ProsecutionControlPerson PCP ON PCP.prosecution_id = PR.prosecution_id) ");
            sb.Append("INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id ");
            sb.Append("WHERE CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    // Maps the adapter's default result name "Table" onto the typed table, so Fill
                    // fills ProsecutionDS.Prosecution instead of adding a new table named "Table".
                    adapter.TableMappings.Add("Table", "Prosecution");
                    adapter.SelectCommand = command;

                    ProsecutionDS ds = new ProsecutionDS();
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении привлечений", e);
            }
        }

        /// <summary>
        /// Loads every ProsecutionViolation link whose violation belongs to the procedure, filtered
        /// through the Violation table, which carries manproc_id.
        /// </summary>
        public ProsecutionViolationDS GetAllProsecutionViolations(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT PRV.* FROM ProsecutionViolation PRV ");
            sb.Append("INNER JOIN Violation V ");
            sb.Append("ON V.violation_id = PRV.violation_id ");
            sb.Append("WHERE V.manproc_id = @manproc_id ");
            // Rows arrive ordered by the violation's type, then its number_line, and Fill keeps
            // that order in the table.
            sb.Append("ORDER BY V.violation_type_id, V.number_line");
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ProsecutionViolation");
                    adapter.SelectCommand = command;

                    ProsecutionViolationDS ds = new ProsecutionViolationDS();
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении привлечений", e);
            }
        }

        /// <summary>
        /// Returns the highest prosecution_id in the whole Prosecution table, across all
        /// procedures, or 0 when the table is empty. Runs outside any transaction.
        /// </summary>
        public int GetLastNumber()
        {
            string sql = "SELECT MAX(prosecution_id) FROM Prosecution";

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sql;
                    object value = command.ExecuteScalar();
                    if (!DBCommandsHelper.IsDbNull(value))
                        return (int)value;
                    else
                        return 0;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении номера последнего привлечения", e);
            }
        }

        /// <summary>
        /// Inserts a new prosecution and its links as one unit in a ReadCommitted transaction. The
        /// Prosecution row is written before the link rows that carry its prosecution_id.
        /// </summary>
        public void AddProsecution(ProsecutionDS prosecutionDS, ProsecutionViolationDS prosecutionViolationDS, ProsecutionControlPersonDS prosecutionControlPersonDS)
        {
            IDbTransaction tr = null;
            try
            {
                tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                AddProsecutionRow(prosecutionDS, tr);
                AddProsecutionViolation(prosecutionViolationDS, tr);
                AddProsecutionControlPerson(prosecutionControlPersonDS, tr);

                tr.Commit();
            }
            catch
            {
                if (tr != null)
                    tr.Rollback();
                // A bare throw rethrows the helper's ApplicationException unchanged, keeping its
                // message and stack.
                throw;
            }
        }

        /// <summary>
        /// Writes the rows of ds.Prosecution through adapter.Update with only an InsertCommand set,
        /// so the DataSet is expected to hold new rows in the Added state. The five parameters take
        /// their values per row from the source columns named in the last argument.
        /// </summary>
        private void AddProsecutionRow(ProsecutionDS ds, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO Prosecution (prosecution_id, send_date, ");
            sb.Append("claim_sum, prosecution_result, jud_act_date) ");
            sb.Append("VALUES (@prosecution_id, @send_date, @claim_sum, ");
            sb.Append("@prosecution_result, @jud_act_date)");

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    // No value is set here; the adapter copies each row's prosecution_id into this
                    // parameter as it processes that row.
                    DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@send_date", DbType.Date, 0, "send_date");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@claim_sum", DbType.Currency, 0, "claim_sum");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_result", DbType.String, 0, "prosecution_result");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@jud_act_date", DbType.Date, 0, "jud_act_date");

                    // Enlisting the command in tr ties the insert to AddProsecution's commit or
                    // rollback.
                    command.Transaction = tr;

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "Prosecution");
                    adapter.InsertCommand = command;
                    adapter.Update(ds);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при добавлении привлечения", e);
            }
        }

        /// <summary>
        /// Inserts the ProsecutionViolation rows that GetChanges reports as Added, using the shared
        /// INSERT command enlisted in tr.
        /// </summary>
        private void AddProsecutionViolation(ProsecutionViolationDS ds, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = GetAddProsecutionViolationCommand())
                {
                    command.Transaction = tr;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ProsecutionViolation");
                    adapter.InsertCommand = command;

                    foreach (ProsecutionViolationDS.ProsecutionViolationRow row in ds.ProsecutionViolation)
                    {
                        if (row.RowState == DataRowState.Modified)
                            row.SetAdded();
                    }
                    // GetChanges copies only Added rows into a new DataSet, or returns null when
                    // there are none, which the guard skips. Update then runs on the copy, so the
                    // rows in ds keep their state.
                    DataSet changedDS = ds.GetChanges(DataRowState.Added);
                    if (changedDS != null)
                        adapter.Update(changedDS);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при добавлении связи привлечения и нарушения", e);
            }
        }

        /// <summary>
        /// Inserts one prosecution-violation pair by value, for the copy path, where there is no
        /// DataSet.
        /// </summary>
        private void AddProsecutionViolation(int prosecutionId, int violationId, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = GetAddProsecutionViolationCommand())
                {
                    // The command comes from Connection, but it is pointed at the transaction's
                    // own connection so that connection and transaction match.
                    command.Connection = tr.Connection;
                    command.Transaction = tr;
                    (command.Parameters["@prosecution_id"] as IDbDataParameter).Value = prosecutionId;
                    (command.Parameters["@violation_id"] as IDbDataParameter).Value = violationId;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при добавлении связи привлечения и нарушения", e);
            }
        }

        /// <summary>
        /// Inserts the ProsecutionControlPerson rows that GetChanges reports as Added, in the same
        /// way AddProsecutionViolation does for violation links.
        /// </summary>
        private void AddProsecutionControlPerson(ProsecutionControlPersonDS ds, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = GetAddProsecutionControlPersonCommand())
                {
                    command.Transaction = tr;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ProsecutionControlPerson");
                    adapter.InsertCommand = command;

                    foreach (ProsecutionControlPersonDS.ProsecutionControlPersonRow row in ds.ProsecutionControlPerson)
                    {
                        if (row.RowState == DataRowState.Modified)
                            row.SetAdded();
                    }
                    // GetChanges returns null when no row is Added; in that case no insert runs.
                    DataSet changedDS = ds.GetChanges(DataRowState.Added);
                    if (changedDS != null)
                        adapter.Update(changedDS);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при добавлении связи привлечения и КДЛ", e);
            }
        }

        /// <summary>
        /// Inserts one prosecution to control-person pair by value within tr;
        /// CopyProsecutionsByControlPersons calls it for each relinked person.
        /// </summary>
        private void AddProsecutionControlPerson(int prosecutionId, int controlPersonId, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = GetAddProsecutionControlPersonCommand())
                {
                    // The command is attached to the transaction's connection so the insert runs
                    // inside the caller's transaction.
                    command.Connection = tr.Connection;
                    command.Transaction = tr;
                    (command.Parameters["@prosecution_id"] as IDbDataParameter).Value = prosecutionId;
                    (command.Parameters["@control_person_id"] as IDbDataParameter).Value = controlPersonId;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при добавлении связи привлечения и КДЛ", e);
            }
        }

        /// <summary>
        /// Saves an edited prosecution in one ReadCommitted transaction: the Prosecution row first,
        /// then the added and removed violation links, then the added and removed control-person
        /// links. Any helper failure rolls everything back.
        /// </summary>
        public void UpdateProsecution(ProsecutionDS prosecutionDS, ProsecutionViolationDS changedViolationsDS, ProsecutionControlPersonDS changedControlPersonDS)
        {
            IDbTransaction tr = null;
            try
            {
                tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                UpdateProsecutionRow(prosecutionDS, tr);
                UpdateProsecutionViolation(changedViolationsDS, tr);
                UpdateProsecutionControlPersons(changedControlPersonDS, tr);

                tr.Commit();
            }
            catch
            {
                if (tr != null)
                    tr.Rollback();
                // Rethrows the helper's ApplicationException unchanged after the rollback.
                throw;
            }
        }

        /// <summary>
        /// Writes the rows of ds.Prosecution with a single UPDATE keyed on prosecution_id, enlisted
        /// in the given transaction. The same command serves as InsertCommand and UpdateCommand, so
        /// both Added and Modified rows run this UPDATE.
        /// </summary>
        internal void UpdateProsecutionRow(ProsecutionDS ds, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE Prosecution SET ");
            sb.Append("send_date = @send_date,");
            sb.Append("claim_sum = @claim_sum,");
            sb.Append("prosecution_result = @prosecution_result, ");
            sb.Append("jud_act_date = @jud_act_date ");
            sb.Append("WHERE prosecution_id = @prosecution_id");

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();

                    // Parameters are added in the order their placeholders appear in the SQL,
                    // prosecution_id last. Keep that order when editing the statement, because
                    // providers that bind by position rely on it.
                    DBCommandsHelper.AddParameterWithoutValue(command, "@send_date", DbType.Date, 0, "send_date");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@claim_sum", DbType.Currency, 0, "claim_sum");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_result", DbType.String, 0, "prosecution_result");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@jud_act_date", DbType.Date, 0, "jud_act_date");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");

                    command.Transaction = tr;

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "Prosecution");
                    adapter.InsertCommand = command;
                    adapter.UpdateCommand = command;
                    adapter.Update(ds);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при обновлении привлечения", e);
            }
        }

        /// <summary>
        /// Applies the link changes for one prosecution: rows in the Added state run the INSERT and
        /// rows in the Deleted state run the DELETE, both enlisted in tr. Rows in any other state
        /// are not sent.
        /// </summary>
        private void UpdateProsecutionViolation(ProsecutionViolationDS ds, IDbTransaction tr)
        {
            try
            {
                IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                adapter.TableMappings.Add("Table", "ProsecutionViolation");

                // The INSERT and DELETE commands are built fresh from Connection and both enlisted
                // in tr.
                adapter.InsertCommand = GetAddProsecutionViolationCommand();
                adapter.InsertCommand.Transaction = tr;

                adapter.DeleteCommand = GetDeleteProsecutionViolationCommand();
                adapter.DeleteCommand.Transaction = tr;

                // Added and deleted rows are split into two change sets, so all inserts run before
                // any delete. Either set is null when no row has that state.
                DataSet insertDS = ds.GetChanges(DataRowState.Added);
                DataSet deleteDS = ds.GetChanges(DataRowState.Deleted);

                if (insertDS != null)
                    adapter.Update(insertDS);
                if (deleteDS != null)
                    adapter.Update(deleteDS);
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при обновлении данных о нарушениях связанных с привлечением.", e);
            }
        }

        /// <summary>
        /// Same scheme as UpdateProsecutionViolation, applied to ProsecutionControlPerson rows:
        /// Added rows are inserted and Deleted rows are deleted, in that order, within tr.
        /// </summary>
        private void UpdateProsecutionControlPersons(ProsecutionControlPersonDS ds, IDbTransaction tr)
        {
            try
            {
                IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                adapter.TableMappings.Add("Table", "ProsecutionControlPerson");

                adapter.InsertCommand = GetAddProsecutionControlPersonCommand() ;
                adapter.InsertCommand.Transaction = tr;

                adapter.DeleteCommand = GetDeleteProsecutionControlPersonCommand();
                adapter.DeleteCommand.Transaction = tr;

                // Each GetChanges call returns a copy holding only rows in one state, or null when
                // there are none.
                DataSet insertDS = ds.GetChanges(DataRowState.Added);
                DataSet deleteDS = ds.GetChanges(DataRowState.Deleted);

                if (insertDS != null)
                    adapter.Update(insertDS);
                if (deleteDS != null)
                    adapter.Update(deleteDS);
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при обновлении данных о КДЛ связанных с привлечением.", e);
            }
        }

        /// <summary>
        /// Builds, without executing, an INSERT for one prosecution-violation pair from Connection;
        /// the caller owns its disposal and sets the transaction. The parameters are bound to
        /// source columns, so the command serves as an adapter InsertCommand, and after setting
        /// values by name it also runs on its own.
        /// </summary>
        private IDbCommand GetAddProsecutionViolationCommand()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO ProsecutionViolation ");
            sb.Append("(prosecution_id,violation_id) ");
            sb.Append("VALUES (@prosecution_id,@violation_id)");

            IDbCommand command = Connection.CreateCommand();
            command.CommandText = sb.ToString();
            // The parameter names must match the ones the single-pair overloads look up in
            // Parameters by name.
            DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");
            DBCommandsHelper.AddParameterWithoutValue(command, "@violation_id", DbType.Int32, 0, "violation_id");

            return command;
        }

        /// <summary>
        /// Builds a DELETE that removes exactly one link row, matched by both ids of the pair.
        /// </summary>
        private IDbCommand GetDeleteProsecutionViolationCommand()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM ProsecutionViolation ");
            sb.Append("WHERE prosecution_id = @prosecution_id AND violation_id = @violation_id");

            IDbCommand command = Connection.CreateCommand();
            command.CommandText = sb.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");
            DBCommandsHelper.AddParameterWithoutValue(command, "@violation_id", DbType.Int32, 0, "violation_id");

            return command;
        }

        /// <summary>
        /// Builds an INSERT for one prosecution to control-person pair, serving both the adapter
        /// and the single-pair overload, as GetAddProsecutionViolationCommand does for violations.
        /// </summary>
        private IDbCommand GetAddProsecutionControlPersonCommand()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("INSERT INTO ProsecutionControlPerson ");
            sb.Append("(prosecution_id,control_person_id) ");
            sb.Append("VALUES (@prosecution_id,@control_person_id)");

            IDbCommand command = Connection.CreateCommand();
            command.CommandText = sb.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");
            DBCommandsHelper.AddParameterWithoutValue(command, "@control_person_id", DbType.Int32, 0, "control_person_id");

            return command;
        }

        /// <summary>
        /// Builds a DELETE keyed by both ids, so only that one link row is removed.
        /// </summary>
        private IDbCommand GetDeleteProsecutionControlPersonCommand()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("DELETE FROM ProsecutionControlPerson ");
            sb.Append("WHERE prosecution_id = @prosecution_id AND control_person_id = @control_person_id");

            IDbCommand command = Connection.CreateCommand();
            command.CommandText = sb.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, "@prosecution_id", DbType.Int32, 0, "prosecution_id");
            DBCommandsHelper.AddParameterWithoutValue(command, "@control_person_id", DbType.Int32, 0, "control_person_id");

            return command;
        }

        /// <summary>
        /// Loads all violation links of one prosecution into a new ProsecutionViolationDS; the
        /// table is empty when there are none.
        /// </summary>
        public ProsecutionViolationDS GetProsecutionViolationsByProsecutionId(int prosecutionId)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT * FROM ProsecutionViolation ");
            sb.Append("WHERE prosecution_id = @prosecution_id");

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, "@prosecution_id", DbType.Int32, prosecutionId);

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ProsecutionViolation");
                    adapter.SelectCommand = command;

                    ProsecutionViolationDS ds = new ProsecutionViolationDS();
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении связей нарушений и привлечений", e);
            }
        }

        /// <summary>
        /// Builds a map from prosecution_id to the violation_ids linked to it, limited to
        /// violations of the procedure. Example: link rows (1,10), (1,11), (2,10) give {1: [10,
        /// 11], 2: [10]}.
        /// </summary>
        private Dictionary<int, List<int>> GetProsecutionViolationsByManprocId(Guid manprocId, IDbTransaction tr)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT PV.prosecution_id, PV.violation_id FROM ProsecutionViolation PV ");
            sb.Append("INNER JOIN Violation V ON V.violation_id = PV.violation_id ");
            sb.Append("WHERE V.manproc_id = @manproc_id ");

            Dictionary<int, List<int>> items = new Dictionary<int, List<int>>();

            try
            {
                IDbCommand command = null;
                // With a transaction the command uses tr's connection and is enlisted in it;
                // without one it runs plainly on Connection.
                if (tr != null)
                    command = tr.Connection.CreateCommand();
                else
                    command = Connection.CreateCommand();

                using (command)
                {
                    command.CommandText = sb.ToString();
                    if (tr != null)
                        command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int prosecutionId = Convert.ToInt32(reader["prosecution_id"]);
                            int violationId = Convert.ToInt32(reader["violation_id"]);

                            List<int> prosecutionViolationIds = null;
                            // The first row for a prosecution creates its list, and later rows
                            // append to it; a repeated pair would be added again.
                            if (items.ContainsKey(prosecutionId))
                            {
                                prosecutionViolationIds = items[prosecutionId];
                                prosecutionViolationIds.Add(violationId);
                            }
                            else
                            {
                                prosecutionViolationIds = new List<int>();
                                prosecutionViolationIds.Add(violationId);
                                items.Add(prosecutionId, prosecutionViolationIds);
                            }
                        }
                    }
                }

                // An empty dictionary comes back when the procedure has no violation links.
                return items;
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка получения связей нарушений с привлечениями по процедуре.", e);
            }
        }

        /// <summary>
        /// Deletes the Prosecution row by id outside any transaction. This method does not delete
        /// link rows, and an id that matches nothing raises no error.
        /// </summary>
        public void DeleteProsecution(int prosecutionId)
        {
            string sql = "DELETE FROM Prosecution WHERE prosecution_id = @prosecution_id";

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sql;
                    DBCommandsHelper.AddParameterWithValue(command, "@prosecution_id", DbType.Int32, prosecutionId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при удалении привлечения", e);
            }
        }

        /// <summary>
        /// Returns a new ProsecutionDS holding the matching row, or an empty table when the id does
        /// not exist.
        /// </summary>
        public ProsecutionDS GetById(int prosecutionId)
        {
            string sql = "SELECT * FROM Prosecution WHERE prosecution_id = @prosecution_id";

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sql;
                    DBCommandsHelper.AddParameterWithValue(command, "@prosecution_id", DbType.Int32, prosecutionId);

                    ProsecutionDS ds = new ProsecutionDS();
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "Prosecution");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении привлечения", e);
            }
        }

        /// <summary>
        /// Loads all control-person links of one prosecution into a new ProsecutionControlPersonDS,
        /// empty when there are none.
        /// </summary>
        public ProsecutionControlPersonDS GetProsecutionControlPersonsByProsecutionId(int prosecutionId)
        {
            string sql = "SELECT * FROM ProsecutionControlPerson WHERE prosecution_id = @prosecution_id";

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sql;
                    DBCommandsHelper.AddParameterWithValue(command, "@prosecution_id", DbType.Int32, prosecutionId);

                    ProsecutionControlPersonDS ds = new ProsecutionControlPersonDS();
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ProsecutionControlPerson");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении записей связок КДЛ и привлечений", e);
            }
        }

        /// <summary>
        /// Counts distinct prosecutions linked to any control person of the procedure. The inner
        /// GROUP BY collapses multiple links to one row per prosecution, so prosecution 1 linked to
        /// two persons plus prosecution 2 linked to one gives 2.
        /// </summary>
        public int GetProsecutionsCount(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT COUNT(*) FROM (");
            sb.AppendLine("  SELECT P.prosecution_id FROM (Prosecution P ");
            sb.AppendLine("  INNER JOIN ProsecutionControlPerson PCP ON PCP.prosecution_id = P.prosecution_id) ");
            sb.AppendLine("  INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id ");
            sb.AppendLine("  WHERE CP.manproc_id = @manproc_id");
            sb.AppendLine("  GROUP BY P.prosecution_id)");

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sb.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    object value = command.ExecuteScalar();
                    // A NULL result maps to 0; any other value is converted with Convert.ToInt32.
                    if (DBCommandsHelper.IsDbNull(value))
                        return 0;
                    else
                        return Convert.ToInt32(value);
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении количества привлечений по процедуре.", e);
            }
        }

        /// <summary>
        /// Builds a map from prosecution_id to the control_person_ids linked to it, for control
        /// persons of the procedure. tr is optional, so callers outside a transaction can omit it.
        /// </summary>
        public Dictionary<int, List<int>> GetProsecutionControlPersonsByManprocId(Guid manprocId, IDbTransaction tr = null)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT PCP.* FROM ProsecutionControlPerson PCP ");
            sb.AppendLine("INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id ");
            sb.AppendLine("WHERE CP.manproc_id = @manproc_id");

            Dictionary<int, List<int>> items = new Dictionary<int, List<int>>();

            try
            {
                IDbCommand command = null;
                // Inside the copy path the query must see rows written earlier in the same
                // transaction, so it uses tr's connection and enlists in tr.
                if (tr != null)
                    command = tr.Connection.CreateCommand();
                else
                    command = Connection.CreateCommand();

                using (command)
                {
                    command.CommandText = sb.ToString();
                    if (tr != null)
                        command.Transaction = tr;

                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, manprocId);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int controlPersonId = Convert.ToInt32(reader["control_person_id"]);
                            int prosecutionId = Convert.ToInt32(reader["prosecution_id"]);

                            List<int> controlPersonIds = null;
                            // The first row for a prosecution creates its list; either way the
                            // person id is appended below.
                            if (!items.ContainsKey(prosecutionId))
                            {
                                controlPersonIds = new List<int>();
                                items.Add(prosecutionId, controlPersonIds);
                            }
                            else
                                controlPersonIds = items[prosecutionId];

                            controlPersonIds.Add(controlPersonId);
                        }
                    }
                }

                return items;
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при получении идентификаторов КДЛ по всем привлечениям по процедуре.", e);
            }
        }

        /// <summary>
        /// Copies a procedure's control persons, prosecutions, violations and the links between
        /// them into another procedure, all inside the caller's transaction. The method never
        /// commits or rolls back tr. Each step returns an old-to-new id map that later steps use to
        /// rebuild links, so the order of steps matters.
        /// </summary>
        public void CopyProsecutionsToNewProcedure(Guid oldManprocId, Guid newManprocId, IDbTransaction tr)
        {
            try
            {
                //копируем привилеченных лиц
                ControlPersonDAO controlPersonDAO = new ControlPersonDAO(tr.Connection);
                // Returns a map from each copied control person's old id to its new id; both DAOs
                // work on tr's connection.
                Dictionary<int, int> newControlPersonByOld = controlPersonDAO.CopyControlPersonsToNewProcedure(oldManprocId, newManprocId, tr);

                //копируем связи привлечённых лиц
                Dictionary<int, List<int>> controlPersonListByProsecutionId = GetProsecutionControlPersonsByManprocId(oldManprocId, tr);
                // The keys of the link map decide which prosecutions get copied, so prosecutions
                // with no control-person link in the old procedure are not copied.
                Dictionary<int, int> newProsectionByOld = CopyProsecutionsByControlPersons(newControlPersonByOld, controlPersonListByProsecutionId, tr);

                //копируем нарушения
                ViolationDAO violationDAO = new ViolationDAO(tr.Connection);
                // Returns a map from each copied violation's old id to its new id, needed next to
                // relink violations.
                Dictionary<int, int> newViolationByOld = violationDAO.CopyViolationsToNewProcedure(oldManprocId, newManprocId, tr);

                //копируем связи нарушений с привлечёнными лицами
                Dictionary<int, List<int>> violationListByProsecutionId = GetProsecutionViolationsByManprocId(oldManprocId, tr);

                // Relinks the copies using both maps; any pair whose prosecution or violation was
                // not copied is skipped.
                CopyProsecutionViolationToNewProcedure(newViolationByOld, violationListByProsecutionId, newProsectionByOld, tr);
            }
            catch (Exception e)
            {
                throw new ApplicationException("Произошла ошибка при копировании субсидиарной ответственности в новую процедуру.", e);
            }
        }

        /// <summary>
        /// Copies each listed prosecution row under a new id and relinks it to the copied control
        /// persons. Returns a map from each old prosecution id to its new id. Example: with a
        /// current maximum id of 40 and old prosecutions 3 and 8, the copies get ids 41 and 42, and
        /// the map is {3: 41, 8: 42}.
        /// </summary>
        private Dictionary<int, int> CopyProsecutionsByControlPersons(Dictionary<int, int> newControlPersonByOld, Dictionary<int, List<int>> controlPersonListByProsecutionId, IDbTransaction tr)
        {
            Dictionary<int, int> items = new Dictionary<int, int>();
            // The Prosecution column list is read once and reused for every INSERT ... SELECT
            // built below.
            DataColumn[] columns = DBCommandsHelper.GetTableColumns(Connection, "Prosecution");

            // The maximum id is read once inside tr; later ids come from incrementing this local
            // counter.
            int prosecutionId = GetMaxId(tr);
            foreach (int oldProsecutionId in controlPersonListByProsecutionId.Keys)
            {
                //дополнительные поля
                Dictionary<string, object> inserts = new Dictionary<string, object>();
                // The pre-increment gives the first copy the id max+1; every other column is
                // copied from the old row.
                inserts.Add("prosecution_id", ++prosecutionId);

                Dictionary<string, object> selectEquals = new Dictionary<string, object>();
                selectEquals.Add("prosecution_id", oldProsecutionId);

                // CommandController builds an INSERT ... SELECT that copies the row whose
                // prosecution_id equals the old id, with prosecution_id replaced by the new value.
                IDbCommand command = CommandController.GetInsertFromSelectCommand(Connection, "Prosecution", columns, inserts, selectEquals);
                command.Transaction = tr;
                command.ExecuteNonQuery();

                foreach (int oldControlPersonId in controlPersonListByProsecutionId[oldProsecutionId])
                {
                    // Old control persons that did not get a new copy are skipped, so no link is
                    // written for them.
                    if (newControlPersonByOld.ContainsKey(oldControlPersonId))
                    {
                        int newControlPersonId = newControlPersonByOld[oldControlPersonId];
                        AddProsecutionControlPerson(prosecutionId, newControlPersonId, tr);
                    }
                }

                // Records the new id so CopyProsecutionViolationToNewProcedure can relink
                // violations to this copy.
                items.Add(oldProsecutionId, prosecutionId);
            }

            return items;
        }

        /// <summary>
        /// For each old prosecution that was copied, inserts links between its copy and the copies
        /// of its violations, within tr.
        /// </summary>
        private void CopyProsecutionViolationToNewProcedure(Dictionary<int, int> newViolationByOld, Dictionary<int, List<int>> violationListByProsecutionId, Dictionary<int, int> newProsecutionByOld, IDbTransaction tr)
        {
            foreach (int oldProsecutionId in violationListByProsecutionId.Keys)
            {
                // Prosecutions that were not copied, such as those without control-person links,
                // get no violation links.
                if (newProsecutionByOld.ContainsKey(oldProsecutionId))
                {
                    int newProsecutionId = newProsecutionByOld[oldProsecutionId];
                    foreach (int oldViolationId in violationListByProsecutionId[oldProsecutionId])
                    {
                        // Violations that were not copied are skipped, so their links are dropped.
                        if (newViolationByOld.ContainsKey(oldViolationId))
                        {
                            int newViolationId = newViolationByOld[oldViolationId];
                            AddProsecutionViolation(newProsecutionId, newViolationId, tr);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the highest prosecution_id inside the given transaction, so rows inserted earlier
        /// in the same transaction are counted; returns 0 for an empty table.
        /// </summary>
        private int GetMaxId(IDbTransaction tr)
        {
            string sql = "SELECT MAX(prosecution_id) FROM Prosecution";

            IDbCommand command = Connection.CreateCommand();
            command.CommandText = sql;
            command.Transaction = tr;

            using (command)
            {
                object value = command.ExecuteScalar();

                // Both null (no result) and DBNull (MAX over no rows) map to 0, so the first
                // copied id becomes 1.
                if (value != null && value != DBNull.Value)
                    return Convert.ToInt32(value);
                else
                    return 0;
            }
        }
    }
}
