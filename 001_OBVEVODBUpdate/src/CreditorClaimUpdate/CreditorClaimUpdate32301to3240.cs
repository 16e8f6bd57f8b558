/*
 * Loads every CreditorRegistry and CreditorClaim row into one typed CreditorRegistryDS inside the
 * caller's transaction. It passes each non-null, non-empty text field through
 * StringUtils.GetStringWithoutControlChar, then writes rows back with UPDATE statements keyed by
 * registry_id and claim_id. Update stores the connection and transaction in fields that every
 * read, write and command builder relies on, so it has to run first; calling the public
 * UpdateCreditorClaim() on its own leaves those fields null. The steps run in order: both reads,
 * then the in-memory pass, then the two writes. Any failure surfaces as a BOException wrapping the
 * cause.
 */
using System;
using System.Data;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.CreditorClaimUpdate
{
    public class CreditorClaimUpdate32301to3240
    {
        private readonly ILog log = LogManager.GetLogger(typeof (CreditorClaimUpdate32301to3240));

        private IDbConnection connection;
        private IDbTransaction transaction;

        private string NoteFieldName
        {
            // note is quoted per server type: brackets for MS Access and double quotes otherwise,
            // so the name is not read as a keyword.
            get { return DB.GetConnectionType(connection) == DB.DBConnectionType.MSAccess ? "[note]" : @"""note"""; }
        }

        /// <summary>
        /// The connection and transaction given here are kept for the whole run. Nothing in this
        /// class commits or rolls back, so the caller decides whether the changes stay.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Начало обновления требований кредиторов версии 3.230.1 -- 3.240");

            this.connection = connection;
            this.transaction = updateTrans;
            this.UpdateCreditorClaim();

            log.InfoFormat("Закончили обновление требований кредиторов версии 3.230.1 -- 3.240");
        }

        /// <summary>
        /// Both tables are read into one DataSet before anything changes, so the later HasChanges
        /// test sees edits from either table. Every failure, including the BOExceptions thrown by
        /// the steps, is wrapped once more with a version-specific message.
        /// </summary>
        public void UpdateCreditorClaim()
        {
            try
            {
                var creditorRegistryDs = new CreditorRegistryDS();
                ReadCreditorRegistry(creditorRegistryDs);
                ReadCreditorClaim(creditorRegistryDs);

                UpdateCreditorRegistryDS(creditorRegistryDs);
            }
            catch (Exception exception)
            {
                throw new BOException("Ошибка при обновлении требований кредиторов до версии 3.24", exception);
            }
        }
        

        /// <summary>
        /// Fill leaves freshly loaded rows Unchanged, so only rows whose fields are assigned here
        /// become Modified and can reach the database.
        /// </summary>
        public void UpdateCreditorRegistryDS(CreditorRegistryDS ds)
        {
            foreach (CreditorRegistryDS.CreditorRegistryRow row in ds.CreditorRegistry.Rows)
            {
                // The Is...Null test comes first because reading a DBNull column through a typed
                // DataSet property throws StrongTypingException. Empty strings are skipped as
                // well, so a row whose text fields are all null or empty keeps its state here.
                if (!row.IsnoteNull() && !String.IsNullOrEmpty(row.note)) row.note = StringUtils.GetStringWithoutControlChar(row.note);
                if (!row.Ismove_noteNull() && !String.IsNullOrEmpty(row.move_note)) row.move_note = StringUtils.GetStringWithoutControlChar(row.move_note);
            }

            foreach (CreditorRegistryDS.CreditorClaimRow row in ds.CreditorClaim.Rows)
            {
                if (!row.IscommitmentNull() && !String.IsNullOrEmpty(row.commitment)) row.commitment = StringUtils.GetStringWithoutControlChar(row.commitment);
                if (!row.IsclaimNull() && !String.IsNullOrEmpty(row.claim)) row.claim = StringUtils.GetStringWithoutControlChar(row.claim);
                if (!row.IsreasonNull() && !String.IsNullOrEmpty(row.reason)) row.reason = StringUtils.GetStringWithoutControlChar(row.reason);
                if (!row.IsnoteNull() && !String.IsNullOrEmpty(row.note)) row.note = StringUtils.GetStringWithoutControlChar(row.note);
                if (!row.Isexclude_reasonNull() && !String.IsNullOrEmpty(row.exclude_reason)) row.exclude_reason = StringUtils.GetStringWithoutControlChar(row.exclude_reason);
                row.is_archive = row.is_archive;
            }

            // HasChanges looks at the whole DataSet, so both writes start once either table has a
            // modified row. The adapter then sends UPDATE statements only for rows in the Modified
            // state. With no rows loaded or none modified, no SQL runs.
            if ((ds.CreditorRegistry.Count > 0 || ds.CreditorClaim.Count > 0) && ds.HasChanges(DataRowState.Modified))
            {
                UpdateCreditorRegistry(ds);
                UpdateCreditorClaim(ds);
            }
        }

        /// <summary>
        /// Получение списка кредиторов
        /// </summary>
        /// <param name="ds">DataSet для заполнения данными</param>
        private void ReadCreditorRegistry(CreditorRegistryDS ds)
        {
            try
            {
                const string sqlText = @"SELECT * FROM CreditorRegistry";
                using (IDbCommand command = connection.CreateCommand())
                {
                    // Binding the caller's transaction keeps the SELECT inside it. Providers such
                    // as SqlClient refuse to run a command without it while the connection has an
                    // open transaction.
                    command.Transaction = transaction;
                    command.CommandText = sqlText;

                    var adapter = connection.GetAdapter();
                    // Fill names its first result set "Table". This mapping routes those rows into
                    // the typed CreditorRegistry table rather than a new table.
                    adapter.TableMappings.Add("Table", "CreditorRegistry");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);
                }
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при получении данных о кредиторах", exception);
            }
        }

        /// <summary>
        /// Получение списка требований
        /// </summary>
        /// <param name="ds">DataSet для заполнения данными</param>
        private void ReadCreditorClaim(CreditorRegistryDS ds)
        {
            try
            {
                const string sqlText = @"SELECT * FROM CreditorClaim";
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = sqlText;

                    var adapter = connection.GetAdapter();
                    // This is the same mapping as in ReadCreditorRegistry, here pointing at
                    // CreditorClaim, so both tables end up in one DataSet.
                    adapter.TableMappings.Add("Table", "CreditorClaim");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);
                }
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при получении данных о требованиях кредиторов", exception);
            }
        }

        private void UpdateCreditorRegistry(CreditorRegistryDS ds)
        {
            try
            {
                var adapter = connection.GetAdapter();
                // The mapping makes adapter.Update(ds) write only the CreditorRegistry table of
                // the shared DataSet. Only UpdateCommand is set because, after Fill, rows here are
                // only ever Unchanged or Modified, never added or deleted.
                adapter.TableMappings.Add("Table", "CreditorRegistry");
                adapter.UpdateCommand = GetCommandForUpdateCreditorRegistry();
                // The builder returns the command without a transaction, so it is attached here
                // before the adapter runs it.
                adapter.UpdateCommand.Transaction = transaction;

                adapter.Update(ds);
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при обновлении списка кредиторов", exception);
            }
        }

        private void UpdateCreditorClaim(CreditorRegistryDS ds)
        {
            try
            {
                var adapter = connection.GetAdapter();
                adapter.TableMappings.Add("Table", "CreditorClaim");
                adapter.UpdateCommand = GetCommandForUpdateCreditorClaim();
                adapter.UpdateCommand.Transaction = transaction;

                adapter.Update(ds);
            }
            catch (Exception exception)
            {
                throw new BOException("Произошла ошибка при обновлении списка требований", exception);
            }
        }

        private IDbCommand GetCommandForUpdateCreditorRegistry()
        {
            IDbCommand command = connection.CreateCommand();
            // NoteFieldName is the only part formatted into the SQL, and it yields one of two
            // fixed strings; every value goes through parameters. Each parameter's last argument
            // names the DataSet column the adapter reads for each modified row, and @registry_id
            // picks the row to change.
            command.CommandText = String.Format("UPDATE CreditorRegistry SET {0} = @note, move_note = @move_note WHERE registry_id = @registry_id", NoteFieldName);
            command.AddParameterWithoutValue("@note", DbType.String, 255, "note");
            command.AddParameterWithoutValue("@move_note", DbType.String, 255, "move_note");

            command.AddParameterWithoutValue("@registry_id", DbType.Guid, 0, "registry_id");

            return command;
        }

        private IDbCommand GetCommandForUpdateCreditorClaim()
        {
            IDbCommand command = connection.CreateCommand();
            // This sets five text columns of one claim from the row's current values, matched by
            // @claim_id. is_archive is not in the statement, so it is never written back.
            command.CommandText = String.Format("UPDATE CreditorClaim SET commitment = @commitment, claim = @claim, reason = @reason, {0} = @note, exclude_reason = @exclude_reason WHERE claim_id = @claim_id", NoteFieldName);
            command.AddParameterWithoutValue("@commitment", DbType.String, 255, "commitment");
            command.AddParameterWithoutValue("@claim", DbType.String, 0, "claim");
            command.AddParameterWithoutValue("@reason", DbType.String, 0, "reason");
            command.AddParameterWithoutValue("@note", DbType.String, 0, "note");
            command.AddParameterWithoutValue("@exclude_reason", DbType.String, 255, "exclude_reason");

            command.AddParameterWithoutValue("@claim_id", DbType.Guid, 0, "claim_id");

            return command;
        }
    }
}
