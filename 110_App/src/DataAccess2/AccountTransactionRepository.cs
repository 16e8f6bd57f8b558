/*
 * Reads and writes account-transaction rows, process links, process steps, process documents and
 * appointment records through ADO.NET commands on a caller-supplied IDbConnection. Each method
 * creates a command from the connection, attaches the given transaction, binds Guid, boolean,
 * string, date and integer parameters through DBCommandsHelper, and then runs either a reader or
 * ExecuteNonQuery. SQL text and parameter names come from StringTable entries concatenated on
 * every call. The one exception is the account-transaction insert text, which is built once from
 * the table schema and cached in a static field. Every failure is rethrown as a new exception
 * whose message comes from StringTable and which keeps the original as InnerException.
 */
using GARTARO.DBHelpers;
using GARTARO.Domain;
using App.Resources;
using Contacts;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace DataAccess2
{
    /// <summary>
    /// All members are static. The only state shared between calls is insertCommandText, which is
    /// shared across every connection, so the schema seen on the first insert decides the column
    /// list for all later inserts.
    /// </summary>
    internal class AccountTransactionRepository
    {
        public const string AccountTransactionSelect = "SELECT act.* FROM AccountTransaction AS act INNER JOIN Account AS acc ON acc.account_id = act.account_id WHERE acc.manproc_id=@manproc_id";
        /// <summary>
        /// Stays null until the first InsertAccountTransaction call fills it. After that it is
        /// reused for the life of the process without rereading the schema, so a column added to
        /// the table later is not picked up.
        /// </summary>
        private static string insertCommandText;

        /// <summary>
        /// Builds one RecordLinks from the current row by matching each non-null column's name
        /// against a fixed set of StringTable names and handing the typed value to the
        /// corresponding RecordLinks call. Columns with any other name are ignored. Because columns
        /// are matched by name rather than by ordinal, a query may return its columns in any order.
        /// </summary>
        private static RecordLinks ReadAccountTransaction(IDataReader reader)
        {
            RecordLinks record = new RecordLinks();
            // Visits every column of the current row, so the caller must already have positioned
            // the reader with Read().
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // Skipping DBNull here means GetGuid and GetBoolean below never see a null, and
                // the record keeps whatever value it was constructed with for that column.
                if (!reader.IsDBNull(i))
                {
                    // String == is an ordinal, case-sensitive comparison, so a column whose name
                    // differs only in letter case from the StringTable value falls through
                    // unmatched.
                    string name = reader.GetName(i);
                    if (name == StringTable.Vt())
                    {
                        record.A(reader.GetGuid(i));
                    }
                    else if (name == StringTable.CVl())
                    {
                        record.a(reader.GetGuid(i));
                    }
                    else if (name == StringTable.cqp())
                    {
                        // The first two matches pass a plain Guid, while this and the following
                        // branches wrap the value in Guid?, which selects the nullable overloads
                        // of the same method names. Changing the wrapping would route the value to
                        // a different overload.
                        record.A(new Guid?(reader.GetGuid(i)));
                    }
                    else if (name == StringTable.tP())
                    {
                        record.a(new Guid?(reader.GetGuid(i)));
                    }
                    else if (name == StringTable.bgh())
                    {
                        record.b(new Guid?(reader.GetGuid(i)));
                    }
                    else if (name == StringTable.cqQ())
                    {
                        record.C(new Guid?(reader.GetGuid(i)));
                    }
                    else if (name == StringTable.cqq())
                    {
                        record.c(new Guid?(reader.GetGuid(i)));
                    }
                    else if (name == StringTable.cqR())
                    {
                        // The bool overload of the same name is chosen by GetBoolean's return
                        // type, so this column must hold a type the provider's GetBoolean accepts.
                        record.A(reader.GetBoolean(i));
                    }
                }
            }
            // A row in which no column matched, or every column was null, still yields a new
            // default RecordLinks rather than null.
            return record;
        }

        /// <summary>
        /// Returns every transaction row for one manproc id as a fully built list, so the reader
        /// and command are already closed when the caller enumerates. When nothing matches, the
        /// result is an empty list, not null.
        /// </summary>
        public static IEnumerable<RecordLinks> LoadByManProc(Guid manProcId, IDbConnection connection, IDbTransaction transaction = null)
        {
            try
            {
                List<RecordLinks> list = new List<RecordLinks>();
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.cqr();
                    // A command is assigned a transaction only when one is passed in; otherwise
                    // the command keeps its default.
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    // The SQL from cqr() must refer to the parameter name returned by
                    // LocalText649(), or the id never reaches the query.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Each row is copied out before the next Read call moves the reader
                            // past it.
                            list.Add(ReadAccountTransaction(reader));
                        }
                    }
                }
                return list;
            }
            catch (Exception exception)
            {
                // Failures from the command and from ReadAccountTransaction both surface as
                // ApplicationException with the original in InnerException, so provider-specific
                // exception types reach callers only through that property.
                throw new ApplicationException(StringTable.cqS(), exception);
            }
        }

        /// <summary>
        /// Inserts one transaction row for ownerId. The StringTable fragments around the generated
        /// column list must refer to the five parameter names bound below; otherwise the command
        /// fails on its first execution and on every later one, because the text is cached.
        /// </summary>
        public static void InsertAccountTransaction(Guid ownerId, RecordLinks record, IDbConnection connection, IDbTransaction transaction)
        {
            // Only the first call pays for the schema lookup, and every later call reuses the
            // cached text, even when it runs on another connection.
            if (insertCommandText == null)
            {
                // Column names matching these five StringTable entries are removed from the
                // schema-derived list. The list is inserted twice into the statement, so excluding
                // a name here drops it from both places.
                string[] excludedColumns = new string[] { StringTable.Vt(), StringTable.CVl(), StringTable.cqp(), StringTable.tP(), StringTable.VL() };
                // Reads the columns of the table named by tM() through DBCommandsHelper, keeps
                // only their names, drops the excluded ones and sorts the rest with the default
                // string comparer, so the same schema always produces the same text.
                IEnumerable<string> source = DBCommandsHelper.GetTableColumns(connection, StringTable.tM())
                    .Select(column => column.ColumnName)
                    .Where(column => !excludedColumns.Contains<string>(column))
                    .OrderBy(column => column);
                // Example: if the remaining columns are c and a, sorting gives a then c, and str
                // becomes a, the cqs() separator, then c.
                string str = string.Join(StringTable.cqs(), source);
                // The column list is placed twice, between the first and second fragments and
                // between the second and third. Using the same str both times keeps the two copies
                // in identical column order.
                insertCommandText = StringTable.cqT() + str + StringTable.cqt() + str + StringTable.cqU();
            }
            // The cached text is copied once into a local, and only that local is used for the
            // command.
            string commandText = insertCommandText;
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = commandText;
                    command.Transaction = transaction;
                    // The parameter local is never read; the call is kept for its side effect of
                    // adding the parameter. Parameters are added in a fixed order, and with
                    // providers that bind by position rather than by name, this order must match
                    // the placeholder order in the generated text.
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.cqu(), DbType.Guid, record.A());
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqn(), DbType.Guid, record.a());
                    // These two values pass through DBCommandsHelper.DbValue before binding,
                    // unlike the two bound directly above.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqV(), DbType.Guid, DBCommandsHelper.DbValue(record.B()));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqv(), DbType.Guid, DBCommandsHelper.DbValue(record.b()));
                    // ownerId comes from the method argument, not from the record, so the same
                    // record can be inserted under different owners.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cqW(), DbType.Guid, ownerId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                // Schema-lookup errors on the first call are raised before this try block, so they
                // propagate unwrapped; only command errors are wrapped here.
                throw new ApplicationException(StringTable.cqw(), exception);
            }
        }

        /// <summary>
        /// Updates one transaction row from five record values. The statement is rebuilt from three
        /// StringTable fragments on every call rather than cached like the insert text.
        /// </summary>
        public static void UpdateAccountTransaction(RecordLinks record, IDbConnection connection, IDbTransaction transaction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cqX());
            builder.Append(StringTable.cqx());
            builder.Append(StringTable.cqY());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    // record.A() is bound directly at the end, while the four values before it
                    // pass through DbValue. The binding order must match the placeholder order for
                    // providers that bind by position.
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.VD(), DbType.Guid, DBCommandsHelper.DbValue(record.c()));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.Vp(), DbType.Guid, DBCommandsHelper.DbValue(record.SourceId()));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.Vq(), DbType.Guid, DBCommandsHelper.DbValue(record.TargetId()));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.uH(), DbType.Guid, DBCommandsHelper.DbValue(record.C()));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.uF(), DbType.Guid, record.A());
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                // As in the other methods, the caller's transaction is left untouched here, so
                // rolling it back after this exception is the caller's responsibility.
                throw new ApplicationException(StringTable.cqy(), exception);
            }
        }
    }

    /// <summary>
    /// Keeps one connection from its constructor and runs every command on it. The class neither
    /// opens nor disposes that connection.
    /// </summary>
    internal class ProcessLinkRepository
    {
        private IDbConnection connection;

        public ProcessLinkRepository(IDbConnection connectionMan)
        {
            connection = connectionMan;
        }

        /// <summary>
        /// Returns one ActionLink per row, taking ordinal 0 as ActionId and ordinal 1 as
        /// ProcedureId, so the query's first two columns must be non-null Guids in that order. When
        /// nothing matches, the result is an empty list.
        /// </summary>
        public IEnumerable<ActionLink> GetProcessLinks(Guid parentId, IDbTransaction transaction = null)
        {
            StringBuilder builder = new StringBuilder();
            // AppendLine puts a line break after each fragment, so the fragments need no trailing
            // space to stay separate.
            builder.AppendLine(StringTable.cqZ());
            builder.AppendLine(StringTable.cqz());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    // Assigning null when no transaction is passed leaves the command outside any
                    // transaction.
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.VX(), DbType.Guid, parentId);
                    List<ActionLink> list = new List<ActionLink>();
                    using (System.Data.IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ActionLink link = new ActionLink();
                            link.ActionId(reader.GetGuid(0));
                            link.ProcedureId(reader.GetGuid(1));
                            list.Add(link);
                        }
                    }
                    // The reader's using block has already closed the reader here, and the list is
                    // complete when returned.
                    return list;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRA(), ex);
            }
        }

        /// <summary>
        /// Builds the ActionLink to return before touching the database, then inserts a row joining
        /// parentId, actionId and procedureId with flag. The returned link carries only the two
        /// ids, not parentId or flag.
        /// </summary>
        public ActionLink InsertProcessLink(Guid parentId, Guid actionId, Guid procedureId, bool flag, IDbTransaction transaction = null)
        {
            ActionLink link = new ActionLink();
            link.ActionId(actionId);
            link.ProcedureId(procedureId);
            StringBuilder builder = new StringBuilder();
            builder.AppendLine(StringTable.cRa());
            builder.AppendLine(StringTable.cRB());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.VW(), DbType.Guid, actionId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.vC(), DbType.Guid, procedureId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.VX(), DbType.Guid, parentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.vc(), DbType.Boolean, flag);
                    command.ExecuteNonQuery();
                }
                // The link is returned only after ExecuteNonQuery completes without throwing; the
                // affected row count is not checked.
                return link;
            }
            catch (Exception ex)
            {
                // The error message names parentId, actionId and procedureId so the failing
                // combination can be identified. Each of the three formats gets a single argument,
                // so it may refer only to {0}; a higher index would throw FormatException inside
                // this catch and replace the original error.
                StringBuilder message = new StringBuilder();
                message.Append(StringTable.cRb());
                message.AppendFormat(StringTable.cRC(), parentId);
                message.AppendFormat(StringTable.cRc(), actionId);
                message.AppendFormat(StringTable.cRD(), procedureId);
                // This format gets an empty argument array, so it must contain no placeholders.
                message.AppendFormat(StringTable.aOf(), new object[0]);
                throw new ApplicationException(message.ToString(), ex);
            }
        }
    }

    /// <summary>
    /// Runs step queries and inserts on the connection handed to its constructor.
    /// </summary>
    internal class ProcessStepRepository
    {
        private IDbConnection connection;

        public ProcessStepRepository(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Collects the first column of each matching row as a Guid for authorId. An empty result
        /// gives an empty list, and a DBNull in that column makes GetGuid throw, which is then
        /// wrapped in ApplicationException.
        /// </summary>
        public List<Guid> GetStepIds(Guid authorId, IDbTransaction transAuthor = null)
        {
            List<Guid> list = new List<Guid>();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRd());
            builder.Append(StringTable.cRE());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transAuthor;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.aNN(), DbType.Guid, authorId);
                    using (System.Data.IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            list.Add(reader.GetGuid(0));
                        }
                    }
                }
                return list;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRe(), ex);
            }
        }

        /// <summary>
        /// Generates the new row id on the client with Guid.NewGuid, so the id is known without
        /// reading it back, and returns it once the insert succeeds.
        /// </summary>
        public Guid InsertStep(Guid ownerId, Guid appointmentId, Guid referenceId, IDbTransaction transaction = null)
        {
            Guid id = Guid.NewGuid();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRF());
            // The statement has two fragments that depend on this check, one in the column part
            // and one in the value part. Both checks run on the same connection, so both fragments
            // come from the same branch.
            if (DBCommandsHelper.IsMSAccess(connection))
            {
                builder.Append(StringTable.cRf());
            }
            else
            {
                builder.Append(StringTable.cRG());
            }
            builder.Append(StringTable.cRg());
            builder.Append(StringTable.cRH());
            // The same acP() fragment separates the two halves of the statement in InsertDocument
            // and InsertLink as well.
            builder.Append(StringTable.acP());
            if (DBCommandsHelper.IsMSAccess(connection))
            {
                builder.Append(StringTable.cRh());
            }
            else
            {
                builder.Append(StringTable.cRI());
            }
            builder.Append(StringTable.cRi());
            builder.Append(StringTable.cRJ());
            builder.Append(StringTable.cRj());
            builder.Append(StringTable.cRK());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    // The binding order (new id, referenceId, appointmentId, ownerId) differs from
                    // the argument order. With a positional provider it must follow the
                    // placeholder order in the assembled text, not the method signature.
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.aPS(), DbType.Guid, id);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aPq(), DbType.Guid, referenceId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, appointmentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aPr(), DbType.Guid, ownerId);
                    command.ExecuteNonQuery();
                    // Returning inside the using block still disposes the command before control
                    // leaves the method.
                    return id;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRk(), ex);
            }
        }

        /// <summary>
        /// Maps every matching row to a ProcedureAction through
        /// DBCommandsHelper.GetAllRowsToObjectList. The transaction argument has no default here,
        /// but null can still be passed.
        /// </summary>
        public List<ProcedureAction> GetSteps(Guid parentId, IDbTransaction transaction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRL());
            builder.Append(StringTable.cRl());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.VX(), DbType.Guid, parentId);
                    // The return value is built before the using block disposes the command.
                    return DBCommandsHelper.GetAllRowsToObjectList<ProcedureAction>(command);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRM(), ex);
            }
        }
    }

    /// <summary>
    /// Runs document queries and statements on the connection handed to its constructor.
    /// </summary>
    internal class ProcessDocumentRepository
    {
        private IDbConnection connection;

        public ProcessDocumentRepository(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Works like GetStepIds, but the query is built from four StringTable fragments. It
        /// returns the first column of each row as a Guid, or an empty list when nothing matches.
        /// </summary>
        public List<Guid> GetDocumentIds(Guid authorId, IDbTransaction transAuthor = null)
        {
            List<Guid> list = new List<Guid>();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRm());
            builder.Append(StringTable.cRN());
            builder.Append(StringTable.cRn());
            builder.Append(StringTable.cRO());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transAuthor;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.aNN(), DbType.Guid, authorId);
                    using (System.Data.IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            list.Add(reader.GetGuid(0));
                        }
                    }
                }
                return list;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRo(), ex);
            }
        }

        /// <summary>
        /// Unlike InsertStep, the caller supplies documentId, which is returned unchanged after the
        /// insert. If the table rejects that id, the error surfaces as ApplicationException.
        /// </summary>
        public Guid InsertDocument(Guid ownerId, Guid documentId, Guid appointmentId, IDbTransaction transaction = null)
        {
            StringBuilder builder = new StringBuilder();
            // Begins with the same cRP() fragment that SoftDeleteDocument starts with.
            builder.Append(StringTable.cRP());
            builder.Append(StringTable.cRp());
            builder.Append(StringTable.acP());
            builder.Append(StringTable.cRQ());
            builder.Append(StringTable.cRq());
            builder.Append(StringTable.cRK());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, appointmentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aPS(), DbType.Guid, documentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aPr(), DbType.Guid, ownerId);
                    command.ExecuteNonQuery();
                    return documentId;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRR(), ex);
            }
        }

        /// <summary>
        /// Runs one non-query for parentId and manProcId with three boolean parameters. The
        /// affected row count is discarded, so matching no row is not an error.
        /// </summary>
        public void SoftDeleteDocument(Guid parentId, Guid manProcId, IDbTransaction transaction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRP());
            builder.Append(StringTable.cRr());
            builder.Append(StringTable.cRS());
            builder.Append(StringTable.acP());
            builder.Append(StringTable.cRs());
            builder.Append(StringTable.cRT());
            builder.Append(StringTable.cRj());
            builder.Append(StringTable.cRl());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);
                    // All three flags are bound to the constant false, so this method fixes their
                    // values and the caller cannot change them.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cRt(), DbType.Boolean, false);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cRU(), DbType.Boolean, false);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cRu(), DbType.Boolean, false);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.VX(), DbType.Guid, parentId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRV(), ex);
            }
        }
    }

    /// <summary>
    /// Reads, inserts and saves appointment data on the connection handed to its constructor.
    /// </summary>
    internal class AppointmentRepository
    {
        private IDbConnection connection;

        public AppointmentRepository(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Maps the rows for one manproc id to AppointmentReference objects through
        /// DBCommandsHelper.GetAllRowsToObjectList.
        /// </summary>
        public List<AppointmentReference> GetAppointments(Guid manProcId, IDbTransaction transaction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRv());
            builder.Append(StringTable.amN());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, manProcId);
                    return DBCommandsHelper.GetAllRowsToObjectList<AppointmentReference>(command);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cRW(), ex);
            }
        }

        /// <summary>
        /// Inserts one row with a client-generated id and returns that id. The appointmentId
        /// argument and reference.AppointmentId are separate values bound under different parameter
        /// names, and authorId may be null because it passes through DbValue.
        /// </summary>
        public Guid InsertAppointmentRecord(Guid appointmentId, Guid? authorId, AppointmentReference reference, IDbTransaction transaction)
        {
            Guid id = Guid.NewGuid();
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.cRw());
            builder.Append(StringTable.cRX());
            // The cRx() fragment is appended here and again further down, so it appears at two
            // positions in the statement.
            builder.Append(StringTable.cRx());
            builder.Append(StringTable.cRY());
            builder.Append(StringTable.cRy());
            builder.Append(StringTable.cRZ());
            builder.Append(StringTable.cRx());
            builder.Append(StringTable.cRz());
            builder.Append(StringTable.crA());
            builder.Append(StringTable.cra());
            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transaction;
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.crB(), DbType.Guid, id);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.bFT(), DbType.Guid, DBCommandsHelper.DbValue(authorId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aNj(), DbType.Guid, appointmentId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crb(), DbType.Guid, reference.RefId);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crC(), DbType.Guid, reference.AppointmentId);
                    command.ExecuteNonQuery();
                    return id;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.crc(), ex);
            }
        }

        /// <summary>
        /// Writes twenty-six appointment values in one command built from sixteen StringTable
        /// fragments. Nullable dates, the other nullable values and most strings pass through
        /// DbValue, while ids, booleans, Type and TaskStatus are bound as they are.
        /// </summary>
        public void SaveAppointment(Appointment appointment, IDbTransaction transAuthor)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.crD());
            builder.Append(StringTable.crd());
            builder.Append(StringTable.crE());
            builder.Append(StringTable.cre());
            builder.Append(StringTable.crF());
            builder.Append(StringTable.crf());
            builder.Append(StringTable.crG());
            builder.Append(StringTable.crg());
            builder.Append(StringTable.bFy());
            builder.Append(StringTable.crH());
            builder.Append(StringTable.crh());
            builder.Append(StringTable.crI());
            builder.Append(StringTable.cri());
            builder.Append(StringTable.crJ());
            builder.Append(StringTable.crj());
            builder.Append(StringTable.crK());
            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = builder.ToString();
                    command.Transaction = transAuthor;
                    // With twenty-six parameters, adding or removing one means changing both the
                    // fragments above and this list, and keeping their order aligned for
                    // positional providers.
                    System.Data.IDbDataParameter parameter = DBCommandsHelper.AddParameterWithValue(command, StringTable.vT(), DbType.Guid, appointment.ID);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.bFT(), DbType.Guid, appointment.AuthorID);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText680(), DbType.Guid, appointment.DebtorID);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, appointment.ManProcID);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crk(), DbType.DateTime, DBCommandsHelper.DbValue(appointment.AppointmentDate));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crL(), DbType.String, DBCommandsHelper.DbValue(appointment.ShortDescription));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.aCA(), DbType.String, DBCommandsHelper.DbValue(appointment.Description));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crl(), DbType.Boolean, appointment.Done);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crM(), DbType.String, DBCommandsHelper.DbValue(appointment.LawText));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CHI(), DbType.String, DBCommandsHelper.DbValue(appointment.Notes));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.abD(), DbType.Int32, appointment.Type);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crm(), DbType.String, DBCommandsHelper.DbValue(appointment.Debtor));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.vU(), DbType.Guid, DBCommandsHelper.DbValue(appointment.RefID));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.VY(), DbType.Int32, DBCommandsHelper.DbValue(appointment.Priority));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.akr(), DbType.Int32, DBCommandsHelper.DbValue(appointment.Tag));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crN(), DbType.String, DBCommandsHelper.DbValue(appointment.GoogleEventId));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.Wk(), DbType.Boolean, appointment.SendToGoogleCalendar);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crn(), DbType.DateTime, DBCommandsHelper.DbValue(appointment.AppointmentEndDate));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crO(), DbType.DateTime, DBCommandsHelper.DbValue(appointment.UpdatedDate));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.Wf(), DbType.Boolean, appointment.IsUnread);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cro(), DbType.String, DBCommandsHelper.DbValue(appointment.Url));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.CpU(), DbType.String, DBCommandsHelper.DbValue(appointment.Address));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crP(), DbType.String, DBCommandsHelper.DbValue(appointment.HearingPlace));
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crp(), DbType.Int32, appointment.TaskStatus);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crQ(), DbType.String, appointment.Histories);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.crq(), DbType.Guid, appointment.AssigneeId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception exception)
            {
                // This method wraps failures in a plain Exception rather than
                // ApplicationException, so handlers that catch only ApplicationException will not
                // see it.
                throw new Exception(StringTable.crR(), exception);
            }
        }
    }
}
