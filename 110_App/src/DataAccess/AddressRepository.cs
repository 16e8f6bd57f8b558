/*
 * Reads, writes and formats contact and organization rows of a BankContactCollection typed dataset
 * through DbSession objects. Each public method opens its own DbSession on the shared
 * DbConnectionManager.Connection, picks one of the session's prepared commands or builds SQL text,
 * and fills a fresh or caller-supplied dataset. Most loaders then pass the result through
 * FormatAllAddresses so every row's DisplayName holds the name produced by FormatWithParts. Insert
 * helpers copy a source row onto a row from NewAddressRow and all funnel into InsertAddresses,
 * while UpdateRow, DeleteAddress and SaveChanges write under their own or a caller's transaction.
 * The string builders load one row with LoadByKey and assemble name or address text from its
 * columns, and failures surface as DataAccessException wrapping the original error.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;

using AddressRowCollection = CreditorRegistry.BankContactCollection.AddressRowCollection;
using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;

namespace DataAccess
{
    /// <summary>
    /// Every member is static, so callers use the class as a set of functions with no instance
    /// state. ComVisible makes the type visible to COM clients as well as .NET code.
    /// </summary>
    [ComVisible(true)]
    public class AddressRepository
    {
        /// <summary>
        /// Logger obtained from LogFactory. Within this class only LoadByKey writes to it, once per
        /// call.
        /// </summary>
        private static readonly log4net.ILog _logger = LogFactory.GetLogger();

        /// <summary>
        /// Logger bound to this type. InsertAddresses uses it to record each organization name it
        /// shortens to 255 characters.
        /// </summary>
        private static readonly log4net.ILog _typeLogger = log4net.LogManager.GetLogger(typeof(AddressRepository));

        /// <summary>
        /// Creates a detached row from the dataset's Contacts table with a new client-side Guid as
        /// Id. The row is not in the table yet, so the caller must still call AddContactRow.
        /// Because the Id is assigned here and not by the database, InsertAddresses can hand the
        /// same value back to the caller after the write.
        /// </summary>
        public static ContactRow NewAddressRow(BankContactCollection dataSet)
        {
            // NewContactRow takes its column defaults and schema from this dataset's Contacts
            // table.
            ContactRow row = dataSet.Contacts.NewContactRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Shortens over-long names, writes every row in Added state and returns the Id of the
        /// first written row, or Guid.Empty when nothing is pending. With a caller transaction the
        /// write joins it and the caller decides commit or rollback. Without one, commit and
        /// rollback only happen if the session itself carries a transaction.
        /// </summary>
        public static Guid InsertAddresses(BankContactCollection dataSet, IDbTransaction transaction = null)
        {
            DbSession session = null;
            try
            {
                // The shared connection is passed by reference into the session.
                session = new DbSession(ref DbConnectionManager.Connection);
                if (transaction != null)
                {
                    session.Transaction = transaction;

                    // The adapter's insert command has to run inside the caller's transaction,
                    // otherwise the insert would be outside the unit of work the caller later
                    // commits or rolls back.
                    session.DataAdapter.InsertCommand.Transaction = session.Transaction;
                }

                // The loop visits every row of the table, not only added ones, so names on
                // unchanged or modified rows in the same dataset are shortened in memory too.
                // Example: a 300-character Name keeps its first 255 characters and the original is
                // logged.
                foreach (ContactRow contact in dataSet.Contacts.Rows)
                {
                    if (contact.Name.Length > 255)
                    {
                        var org_statement = contact.Name;
                        contact.Name = contact.Name.Substring(0, 255);

                        // The log entry holds both the original and the shortened name, so the
                        // dropped tail can be recovered from the log.
                        _typeLogger.ErrorFormat("Короткое наименование организации больше допустимой длины 255: {0}, сокращаю до 255: {1}", org_statement, contact.Name);
                    }

                    // DisplayName gets the same 255-character cut but without a log entry.
                    if (contact.DisplayName.Length > 255)
                    {
                        contact.DisplayName = contact.DisplayName.Substring(0, 255);
                    }
                }
                // GetChanges returns a separate table holding copies of the Added rows, or null
                // when there are none. The early return below relies on that null.
                var addedRows = dataSet.Contacts.GetChanges(DataRowState.Added);
                if (addedRows == null) { return Guid.Empty; }

                // The adapter writes the copied rows. Row states on the caller's original table
                // are left as they were.
                DbAdapterHelper.UpdateTable(session.DataAdapter, addedRows);

                // Only the first added row's Id is returned. When the dataset held several new
                // rows, the other Ids stay available on the caller's own rows.
                var row = (ContactRow)addedRows.Rows[0];

                // Commits only a transaction this method owns. A caller-supplied transaction is
                // never committed here.
                if (transaction == null && session.Transaction != null) { session.Transaction.Commit(); }

                return row.Id;
            }
            catch (Exception ex)
            {
                // ProjectData.SetProjectError stores the exception in the Visual Basic Err object.
                // The same pattern appears in every catch block of this class.
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                // Mirrors the commit rule: rollback is left to the caller when the caller supplied
                // the transaction.
                if (transaction == null && session.Transaction != null) { session.Transaction.Rollback(); }

                // The original exception becomes the inner exception, so callers that catch
                // DataAccessException can still reach the provider's error.
                throw new DataAccessException("Ошибка добалвения организации в БД", ex2);
            }
        }

        /// <summary>
        /// Builds a person contact from a manager row by copying numbered columns onto named
        /// contact fields and inserts it. KindId is always the Person2 group guid. The return value
        /// is the new row's Id from InsertAddresses.
        /// </summary>
        public static Guid InsertRecord(ManagerDataSet.ManagerRow manager, IDbTransaction transaction = null)
        {
            BankContactCollection dataSet = new BankContactCollection();
            ContactRow row = NewAddressRow(dataSet);

            row.Name = manager.Column03;
            row.Patronymic = manager.Column04;
            row.GivenName = manager.Column02;
            row.Title = manager.Column11;
            row.Inn = manager.Column30;
            row.Oktmo = manager.Column10;
            row.KindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            row.FullName = manager.Column05;
            row.Ogrn = manager.Column12;
            row.Region = manager.Column07;
            row.District = manager.Column06;
            row.City = manager.Column08;
            row.Street = manager.Column09;
            // Column41 is the only source column checked for null here. A null becomes an empty
            // Provider, while the other columns are copied as read.
            if (manager.IsColumn41Null())
            {
                row.Provider = string.Empty;
            }
            else
            {
                row.Provider = manager.Column41;
            }

            row.Website = manager.Column15;
            row.PhoneNumber = manager.Column14;
            row.Remark = manager.Column13;

            dataSet.Contacts.AddContactRow(row);
            return InsertAddresses(dataSet, transaction);
        }

        /// <summary>
        /// Builds a person contact from a debtor row, trimming the three name parts and copying the
        /// address and legal fields. KindId is fixed to Person2, and a null Provider becomes an
        /// empty string.
        /// </summary>
        public static Guid InsertContact(DebtorTable.DebtorRow debtor, IDbTransaction transaction = null)
        {
            BankContactCollection dataSet = new BankContactCollection();
            ContactRow row = NewAddressRow(dataSet);

            // Trim removes leading and trailing whitespace so later exact-name comparisons such as
            // FilterByName are not thrown off by padding.
            row.Name = debtor.Name.Trim();
            row.Patronymic = debtor.Patronymic.Trim();
            row.GivenName = debtor.GivenName.Trim();
            row.Title = debtor.Title;
            row.Inn = debtor.Inn;
            row.Oktmo = debtor.Oktmo;
            row.KindId = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
            row.FullName = debtor.FullName;
            row.Ogrn = debtor.Ogrn;
            row.Region = debtor.Region;
            row.District = debtor.District;
            row.City = debtor.City;
            row.Street = debtor.Street;
            row.LegalOktmo = debtor.LegalOktmo;
            row.LegalInn = debtor.LegalInn;
            row.LegalKpp = debtor.LegalKpp;
            row.LegalOgrn = debtor.LegalOgrn;
            if (debtor.IsProviderNull())
            {
                row.Provider = string.Empty;
            }
            else
            {
                row.Provider = debtor.Provider;
            }

            row.Website = debtor.Website;
            row.PhoneNumber = debtor.PhoneNumber;
            row.Remark = debtor.Remark;

            dataSet.Contacts.AddContactRow(row);
            return InsertAddresses(dataSet, transaction);
        }

        /// <summary>
        /// Builds a contact whose kind depends on DebtorType. A value of 1 yields a person with
        /// surname, patronymic and given name; any other value yields an organization whose Name
        /// and DisplayName both take PersonGivenName. Legal and address fields are copied in both
        /// cases.
        /// </summary>
        public static Guid InsertContactByKind(DebtorTable.DebtorRow debtor, IDbTransaction transaction = null)
        {
            BankContactCollection dataSet = new BankContactCollection();
            ContactRow row = NewAddressRow(dataSet);

            if (debtor.DebtorType == 1L)
            {
                // Each double quote in the surname is doubled. Example: A"B becomes A""B before it
                // is stored as Name.
                row.Name = debtor.PersonSurname.Replace("\"", "\"\"");
                row.Patronymic = debtor.PersonPatronymic;
                row.GivenName = debtor.PersonGivenName;
            }
            else
            {
                row.Name = debtor.PersonGivenName;
                row.DisplayName = debtor.PersonGivenName;
            }

            row.Title = debtor.Title;
            row.Oktmo = debtor.Oktmo;
            // Interaction.IIf evaluates both GetEnumGuid calls before choosing one and returns
            // object, hence the cast back to Guid. DebtorType 1 maps to Person2, every other value
            // to Organization.
            row.KindId = (Guid)Interaction.IIf(debtor.DebtorType == 1L, RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2), RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization));
            row.Region = debtor.Region;
            row.District = debtor.District;
            row.City = debtor.City;
            row.Street = debtor.Street;
            row.LegalOktmo = debtor.LegalOktmo;
            row.LegalInn = debtor.LegalInn;
            row.LegalKpp = debtor.LegalKpp;
            row.LegalOgrn = debtor.LegalOgrn;

            dataSet.Contacts.AddContactRow(row);
            return InsertAddresses(dataSet, transaction);
        }

        /// <summary>
        /// Builds a contact from a procedure team member. An inactive member becomes a person, with
        /// Name from Name, Patronymic from Description and GivenName from Title. An active member
        /// becomes an organization whose Name and DisplayName both take Name.
        /// </summary>
        public static Guid InsertWebRecord(ManagerProcedureTeamDataSet.TeamRow member, IDbTransaction transaction = null)
        {
            BankContactCollection dataSet = new BankContactCollection();
            ContactRow row = NewAddressRow(dataSet);

            if ((!member.IsActive))
            {
                row.Name = member.Name.Replace("\"", "\"\"");
                row.Patronymic = member.Description;
                row.GivenName = member.Title;
            }
            else
            {
                row.Name = member.Name;
                row.DisplayName = member.Name;
            }

            row.KindId = (Guid)Interaction.IIf(!member.IsActive, RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2), RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Organization));
            // Comment is copied into Inn only when it is not null, so Inn keeps the new row's
            // default otherwise.
            if (!member.IsCommentNull())
            {
                row.Inn = member.Comment;
            }

            dataSet.Contacts.AddContactRow(row);
            return InsertAddresses(dataSet, transaction);
        }

        /// <summary>
        /// Writes the dataset's Modified rows of the Contacts table inside a fresh ReadCommitted
        /// transaction that this method always commits or rolls back itself. Added and Deleted rows
        /// are not written here; SaveChanges covers all three states.
        /// </summary>
        public static void UpdateRow(BankContactCollection dataSet, ContactRow contact, Guid ownerId = default(Guid), ITimestamped timestamp = null)
        {
            DbSession session = null;
            try
            {
                session = new DbSession(ref DbConnectionManager.Connection);
                session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The update command must be enlisted in the new transaction before the adapter
                // runs, or the update would run outside it.
                session.DataAdapter.UpdateCommand.Transaction = session.Transaction;
                // Only rows in Modified state are copied into the table handed to the adapter.
                DataTable changes = dataSet.Contacts.GetChanges(DataRowState.Modified);
                DbAdapterHelper.UpdateTable(session.DataAdapter, changes);
                session.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                // On any failure the method's own transaction is rolled back before the wrapped
                // exception is thrown.
                session.Transaction.Rollback();
                throw new DataAccessException("Ошибка редактирования организции в БД", ex2);
            }
        }

        /// <summary>
        /// Copies a contact onto a creditor registry row. Status gets the composed name from
        /// FormatWithParts. The messenger and email fields are read by raw column name through
        /// GetRowString. Each nullable contact column either copies across or calls the matching
        /// Set...Null method on the target, so a null source always clears the target.
        /// </summary>
        private static void MapToCreditorRow(ContactRow source, CreditorRegistryDataSet.CreditorRow target)
        {
            target.Status = FormatWithParts(source);
            // When Email is null only SetValue24Null runs, and Notes, Category and Code keep
            // whatever the target already held. When Email is present, all three are read by
            // column name.
            if (source.IsEmailNull())
            {
                target.SetValue24Null();
            }
            else
            {
                target.Notes = RecordHelper.GetRowString(source, "email1", RecordHelper.AuditKind.Text);
                target.Category = RecordHelper.GetRowString(source, "email_station1", RecordHelper.AuditKind.Text);
                target.Code = RecordHelper.GetRowString(source, "email2", RecordHelper.AuditKind.Text);
            }

            target.Comment = RecordHelper.GetRowString(source, "icq1", RecordHelper.AuditKind.Text);
            target.Details = RecordHelper.GetRowString(source, "icq2", RecordHelper.AuditKind.Text);
            target.Tag = RecordHelper.GetRowString(source, "skype1", RecordHelper.AuditKind.Text);
            target.Marker = RecordHelper.GetRowString(source, "skype2", RecordHelper.AuditKind.Text);
            target.Label = RecordHelper.GetRowString(source, "rupor1", RecordHelper.AuditKind.Text);
            target.Alias = RecordHelper.GetRowString(source, "rupor2", RecordHelper.AuditKind.Text);
            target.Prefix = RecordHelper.GetRowString(source, "jabber1", RecordHelper.AuditKind.Text);
            target.Suffix = RecordHelper.GetRowString(source, "jabber2", RecordHelper.AuditKind.Text);
            if (source.IsOktmoNull())
            {
                target.SetValue35Null();
            }
            else
            {
                target.Source = source.Oktmo;
            }

            if (source.IsTitleNull())
            {
                target.SetValue36Null();
            }
            else
            {
                target.Origin = source.Title;
            }

            if (source.IsOgrnNull())
            {
                target.SetValue37Null();
            }
            else
            {
                target.Destination = source.Ogrn;
            }

            if (source.IsVariantNull())
            {
                target.SetValue40Null();
            }
            else
            {
                target.Variant = source.Variant;
            }

            if (source.IsContactChannelNull())
            {
                target.SetColumn10Null();
            }
            else
            {
                target.Channel = source.ContactChannel;
            }

            if (source.IsProviderNull())
            {
                target.SetColumn11Null();
            }
            else
            {
                target.Provider = source.Provider;
            }

            // KindId is copied without a null check, unlike the columns above.
            target.AccountId = source.KindId;
        }

        /// <summary>
        /// Deletes one organization row by id inside its own ReadCommitted transaction. The id goes
        /// through RecordHelper.ToDbValue into the delete command's org_id_parameter.
        /// </summary>
        public static void DeleteAddress(Guid id)
        {
            DbSession session = null;
            try
            {
                session = new DbSession(ref DbConnectionManager.Connection);
                session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The delete command has to be enlisted in the transaction before its parameter is
                // set and it is executed.
                session.DeleteCommand.Transaction = session.Transaction;
                ((IDataParameter)session.DeleteCommand.Parameters["org_id_parameter"]).Value = RecordHelper.ToDbValue(id);
                session.DeleteCommand.ExecuteNonQuery();
                session.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                session.Transaction.Rollback();
                throw new DataAccessException("Ошибка удаления организции из БД", ex2);
            }
        }

        /// <summary>
        /// Loads contacts from the session's SecondaryCommand, optionally restricted to ids inside
        /// an IN clause. The filter must therefore be either a comma-separated list of id literals
        /// or a subquery that returns org_id. An empty or null filter adds no WHERE and returns
        /// every row the base command selects. FindBy* and FilterByName all end up here.
        /// </summary>
        public static BankContactCollection LoadByFilter(string filter = "", IDbTransaction transaction = null)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                // The session's SecondaryCommand becomes the adapter's select command, and the
                // text appended below changes that command object's text.
                session.DataAdapter.SelectCommand = session.SecondaryCommand;
                if (transaction != null)
                {
                    // Only the select command is enlisted. The caller's transaction is neither
                    // committed nor rolled back here.
                    session.DataAdapter.SelectCommand.Transaction = transaction;
                }

                if (!string.IsNullOrEmpty(filter))
                {
                    // Example: filter " SELECT org_id FROM edrsr.organizations WHERE org_rco_id=
                    // 'x' " yields "... WHERE o.org_id IN ( SELECT org_id ... )".
                    session.DataAdapter.SelectCommand.CommandText += " WHERE o.org_id IN (" + filter + ")";
                }

                session.DataAdapter.Fill(dataSet);

                // DisplayName is filled on every loaded row before the dataset is returned.
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads the row with the given org id through the session's select command bound to the
        /// orgid parameter. A caller may pass its own connection and transaction; otherwise the
        /// shared connection is used. GetDisplayAddress, BuildAddressText, GetAddressField and the
        /// other text builders all read their row through this method.
        /// </summary>
        public static BankContactCollection LoadByKey(Guid id, IDbTransaction transaction = null, IDbConnection connection = null)
        {
            _logger.WarnFormat(" {0}    ", typeof(AddressRepository).Name);
            try
            {
                // A null connection falls back to the shared DbConnectionManager.Connection, which
                // DbSession then receives by reference.
                if (connection == null)
                { connection = DbConnectionManager.Connection; }

                DbSession session = new DbSession(ref connection);
                BankContactCollection dataSet = new BankContactCollection();
                // The select command comes from the session's AdapterBase view, not from one of
                // the named commands the other loaders use.
                session.DataAdapter.SelectCommand = ((AdapterBase)session).SelectCommand;
                if ((transaction != null))
                {
                    session.DataAdapter.SelectCommand.Transaction = transaction;
                }

                // ToDbValue converts the Guid before binding, as in every other loader here.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(id));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs the session's TextSearchCommand with the id bound to txt_search_parameter and an
        /// optional extra condition. The filter is added as AND (filter), so the base text must
        /// already contain a WHERE clause. Rows come back sorted by org_statement with DisplayName
        /// filled.
        /// </summary>
        public static BankContactCollection LoadByIdWithFilter(Guid id, string filter = "")
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.TextSearchCommand;
                if (!string.IsNullOrEmpty(filter))
                {
                    session.DataAdapter.SelectCommand.CommandText += " AND (" + filter + ")";
                }

                // ORDER BY is appended after the optional filter because in SQL it must follow
                // every WHERE condition.
                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "txt_search_parameter", RecordHelper.ToDbValue(id));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs the session's OwnerSelectCommand with the id bound to txt_search_parameter. A
        /// non-empty ownerId adds the OwnerFilter condition bound to rco_id_parameter, and
        /// Guid.Empty leaves the owner unrestricted.
        /// </summary>
        public static BankContactCollection LoadByTwoIds(Guid id, Guid ownerId = default(Guid))
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.OwnerSelectCommand;
                if ((ownerId != Guid.Empty))
                {
                    // Only the opening parenthesis is written here, so the text from
                    // DbSession.OwnerFilter has to supply the closing one for the statement to
                    // parse.
                    session.DataAdapter.SelectCommand.CommandText += " AND (" + DbSession.OwnerFilter();
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                }

                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "txt_search_parameter", RecordHelper.ToDbValue(id));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Same owner handling as LoadByTwoIds but on StateSelectCommand and with no id parameter.
        /// With ownerId left at Guid.Empty the result is every row the base command selects, sorted
        /// by org_statement.
        /// </summary>
        public static BankContactCollection LoadDefault(Guid ownerId = default(Guid))
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.StateSelectCommand;
                if ((ownerId != Guid.Empty))
                {
                    session.DataAdapter.SelectCommand.CommandText += " AND (" + DbSession.OwnerFilter();
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                }

                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        public static BankContactCollection LoadByCode(int limit, string filter = "")
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.StateSelectCommand;
                if (!string.IsNullOrEmpty(filter))
                {
                    session.DataAdapter.SelectCommand.CommandText += " AND (" + filter + ")";
                }

                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";

                if (DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    // The placeholder lets the OleDb text put the limit wherever the base
                    // statement needs it, not only at the end.
                    session.DataAdapter.SelectCommand.CommandText = session.DataAdapter.SelectCommand.CommandText.Replace("@@limit@@", string.Format(" LIMIT {0}", limit));
                }
                else if (DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
                {
                    session.DataAdapter.SelectCommand.CommandText += string.Format(" LIMIT {0}", limit);
                }

                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Searches organizations whose name, short name, oktmo or inn matches the text,
        /// case-insensitively, among rows with org_ers_have false and the public state id. Unless
        /// unlimited is true, at most 10 rows return, sorted by org_statement. The SQL is built
        /// here instead of taken from the session.
        /// </summary>
        public static BankContactCollection SearchText(string text, bool unlimited = false)
        {
            // Quotes are doubled, and % and _ each get two backslashes in front. Example: O'Neil_1
            // becomes O''Neil\\_1. The text is then bound as a parameter, not spliced into the
            // SQL.
            text = text.Replace("'", "\'\'").Replace("\"", "\"\"").Replace("%", "\\\\%").Replace("_", "\\\\_");

            int limit = 10;

            // The session is created before the try block, so a failure while opening it is not
            // wrapped in DataAccessException.
            DbSession session = new DbSession(ref DbConnectionManager.Connection);
            BankContactCollection dataSet = new BankContactCollection();

            try
            {
                StringBuilder query = new StringBuilder();
                query.Append(" SELECT o.org_id orgid, o.org_statement orgstatement, o.org_short_statement orgshortstatement, o.org_oktmo orgoktmo, o.org_inn orginn, o.org_okato orgokato,");
                query.Append(" o.org_okpo orgokpo, o.org_ogrn orgogrn, o.org_kpp orgkpp, o.org_fact_address orgfactaddress FROM edrsr.organizations o");
                // The ~* operator is PostgreSQL's case-insensitive regular-expression match, so
                // the search text acts as a pattern and not as a literal substring.
                query.Append(" WHERE (o.org_statement ~* :txt_search_parameter OR o.org_short_statement ~* :txt_search_parameter OR o.org_oktmo ~* :txt_search_parameter OR o.org_inn ~* :txt_search_parameter)");

                query.Append(" AND (org_ers_have=false) ");
                query.Append(" AND o.org_state_id=");
                // The state placeholder spelling depends on the provider: @@orgpubstateparameter
                // for OleDb and :orgpubstateparameter for Npgsql.
                if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.OleDb))
                {
                    query.Append("@@orgpubstateparameter");
                }
                else if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.Npgsql))
                {
                    query.Append(":orgpubstateparameter");
                }

                // Versioned.IsNumeric decides whether the text looks like a number. For numeric
                // text, rows with an empty org_inn are excluded.
                if (Versioned.IsNumeric(text))
                {
                    query.Append(" AND NOT (o.org_inn='' OR o.org_inn='')");
                }

                query.Append(" ORDER BY o.org_statement");
                // The cap of 10 applies only when unlimited is false.
                if ((unlimited == false))
                {
                    query.Append(" LIMIT");
                    query.AppendFormat(" {0}", limit);
                }

                session.DataAdapter.SelectCommand = session.Connection.CreateCommand();
                session.DataAdapter.SelectCommand.CommandText = query.ToString();

                // string.Format turns the converted value into its string form before binding.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "txt_search_parameter", string.Format("{0}", RecordHelper.ToDbValue(text)));

                if (Versioned.IsNumeric(text))
                {
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "num_search_parameter", string.Format("{0}", RecordHelper.ToDbValue(text)));
                }

                // The public-state guid fills the org_state_id placeholder written above.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgpubstateparameter", RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.PublicState)));

                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// ERS-flavoured variant of SearchText. It keeps rows with org_ers_have true, uses state
        /// text from StringTable.ErsSearchClause and a state parameter from the caller, and can
        /// restrict by owner. At most 10 rows are requested, sorted by org_statement. The text is
        /// escaped exactly as in SearchText.
        /// </summary>
        public static BankContactCollection SearchByTerm(string text, string state, Guid? ownerId = default(Guid?))
        {
            text = text.Replace("'", "\'\'").Replace("\"", "\"\"").Replace("%", "\\\\%").Replace("_", "\\\\_");

            int limit = 10;

            DbSession session = new DbSession(ref DbConnectionManager.Connection);
            BankContactCollection dataSet = new BankContactCollection();

            try
            {
                StringBuilder query = new StringBuilder();
                query.Append(" SELECT o.org_id orgid, o.org_statement orgstatement, o.org_short_statement orgshortstatement, o.org_oktmo orgoktmo, o.org_inn orginn, o.org_okato orgokato,");
                query.Append(" o.org_okpo orgokpo, o.org_ogrn orgogrn, o.org_kpp orgkpp, o.org_fact_address orgfactaddress FROM edrsr.organizations o");
                if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.OleDb))
                {
                    // Only the OleDb branch writes the WHERE clause with the text match, and it
                    // puts the LIMIT inside that clause.
                    query.AppendFormat(" WHERE (o.org_statement ~* :txt_search_parameter OR o.org_short_statement ~* :txt_search_parameter OR o.org_oktmo ~* :txt_search_parameter OR o.org_inn ~* :txt_search_parameter LIMIT {0})", limit);
                }

                query.Append(" AND (org_ers_have=TRUE) ");
                query.Append(" AND o.org_state_id=");
                query.Append(StringTable.ErsSearchClause());
                if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.OleDb))
                {
                    // The CASE expression picks the extension state when :org_rco_id equals
                    // :orgers_extension_country_id and the transition state otherwise. Only the
                    // placeholder spelling differs between the two providers.
                    query.Append(" AND (org_ers_state_id= :orgers_state_parameter OR org_ers_state_id CASE WHEN :org_rco_id::uuid=:orgers_extension_country_id::uuid THEN @@orgersextensionparameter ELSE @@orgerstransitionparameter END)");
                }
                else if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.Npgsql))
                {
                    query.Append(" AND (org_ers_state_id= :orgers_state_parameter OR org_ers_state_id CASE WHEN :org_rco_id::uuid=:orgers_extension_country_id::uuid THEN :orgersextensionparameter ELSE :orgerstransitionparameter END)");
                }

                if (Versioned.IsNumeric(text))
                {
                    query.Append(" AND NOT (o.org_inn='' OR o.org_inn='')");
                }

                // StringTable.ErsSearchTail adds more statement text before the owner condition
                // and ORDER BY.
                query.Append(StringTable.ErsSearchTail());
                // The owner condition is added only when ownerId has a value and that value is not
                // Guid.Empty; null and Guid.Empty both mean no owner restriction.
                if ((ownerId.HasValue && ownerId.Value != Guid.Empty))
                {
                    query.Append(" AND org_rco_id= :org_rco_id");
                }

                // The LIMIT keyword is always written, but the count of 10 follows it only on
                // Npgsql.
                query.Append(" ORDER BY o.org_statement LIMIT");
                if ((DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.Npgsql))
                {
                    query.AppendFormat(" {0}", limit);
                }

                session.DataAdapter.SelectCommand = session.Connection.CreateCommand();
                session.DataAdapter.SelectCommand.CommandText = query.ToString();

                // The state argument from the caller is bound as orgers_state_parameter.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgers_state_parameter", string.Format("{0}", RecordHelper.ToDbValue(state)));
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "txt_search_parameter", string.Format("{0}", RecordHelper.ToDbValue(text)));

                if (Versioned.IsNumeric(text))
                {
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "num_search_parameter", string.Format("{0}", RecordHelper.ToDbValue(text)));
                }

                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgpubstateparameter", RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.PublicState)));
                if ((ownerId.HasValue && ownerId.Value != Guid.Empty))
                {
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "org_rco_id_parameter", RecordHelper.ToDbValue(ownerId.Value));
                }

                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs the session's search command for the text with the given row cap, then sets
        /// DisplayName per row instead of calling FormatAllAddresses. Person rows get a name from
        /// TextUtils.FormatPersonName, and all other rows copy Name.
        /// </summary>
        public static BankContactCollection LoadWithDisplayNames(string text, int limit = 10)
        {
            IDbCommand command = null;
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);

                command = session.CreateSearchCommand(text, limit);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = command;
                session.DataAdapter.Fill(dataSet);

                Guid personKind = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);

                foreach (var contact in dataSet.Contacts)
                {
                    // The kind is checked per row, so one result can hold both persons and
                    // organizations.
                    if (contact.KindId == personKind)
                    {
                        // GivenName, Patronymic and Name are passed to FormatPersonName in that
                        // order, each null replaced by an empty string. GetContactName passes the
                        // same three columns in the same order.
                        var lastname = contact.IsGivenNameNull() ? string.Empty : contact.GivenName;
                        var firstname = contact.IsPatronymicNull() ? string.Empty : contact.Patronymic;
                        var middlename = contact.IsNameNull() ? string.Empty : contact.Name;

                        contact.DisplayName = TextUtils.FormatPersonName(lastname, firstname, middlename);
                    }
                    else
                    { contact.DisplayName = contact.Name; }
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs the session's short search command and returns the rows as filled. DisplayName is
        /// not computed, so it holds whatever the query returned for it.
        /// </summary>
        public static BankContactCollection LoadWithoutNames(string text, int limit = 10)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                IDbCommand command = session.CreateShortSearchCommand(text, limit);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = command;
                session.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs the kind-specific search command and then sets DisplayName. The person format is
        /// chosen once from the kindId argument, not from each row's KindId, so every row is
        /// formatted the same way.
        /// </summary>
        public static BankContactCollection LoadWithNames(string text, Guid kindId, int limit = 10)
        {
            IDbCommand command = null;

            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                command = session.CreateKindSearchCommand(text, kindId, limit);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = command;
                session.DataAdapter.Fill(dataSet);

                Guid personKind = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
                if (kindId == personKind)
                {
                    foreach (var contact in dataSet.Contacts)
                    {
                        var lastname = contact.IsGivenNameNull() ? string.Empty : contact.GivenName;
                        var firstname = contact.IsPatronymicNull() ? string.Empty : contact.Patronymic;
                        var middlename = contact.IsNameNull() ? string.Empty : contact.Name;

                        contact.DisplayName = TextUtils.FormatPersonName(lastname, firstname, middlename);
                    }
                }
                else
                {
                    foreach (var contact in dataSet.Contacts)
                    { contact.DisplayName = contact.Name; }
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Chooses the search command from the text. Numeric text uses the number search, with
        /// byName passed through. Other text uses the name search when byName is true and the
        /// partial search otherwise. All three are capped at 10 rows, and DisplayName is not
        /// computed.
        /// </summary>
        public static BankContactCollection LoadByNameOrNumber(string text, bool byName)
        {
            IDbCommand command = null;
            DbSession session = null;

            try
            {
                session = new DbSession(ref DbConnectionManager.Connection);
                if (Versioned.IsNumeric(text))
                {
                    command = session.CreateNumberSearchCommand(text, byName, 10);
                }
                else if (byName)
                {
                    command = session.CreateNameSearchCommand(text, 10);
                }
                else
                {
                    command = session.CreatePartialSearchCommand(text, 10);
                }

                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = command;
                session.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Runs OwnerSelectCommand restricted to one owner, with an optional AND filter and at most
        /// limit rows. The provider-specific limit handling matches LoadByCode.
        /// </summary>
        public static BankContactCollection LoadByCodeForOwner(int limit, Guid ownerId, string filter = "")
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.OwnerSelectCommand;

                // The text is assembled in a local string and written back once, after the
                // placeholder replacement.
                string commandText = session.DataAdapter.SelectCommand.CommandText;

                if (!string.IsNullOrEmpty(filter))
                {
                    commandText += " AND (" + filter + ")";
                }

                commandText += " ORDER BY o.org_statement";

                if (DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    commandText = commandText.Replace("@@limit@@", string.Format(" LIMIT {0}", limit));
                }
                else if (DbConnectionManager.GetConnectionKind(session.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
                {
                    commandText += string.Format(" LIMIT {0}", limit);
                }

                session.DataAdapter.SelectCommand.CommandText = commandText;
                // rco_id_parameter is bound even when ownerId is Guid.Empty.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Returns a display name for one contact. A null KindId or any non-person kind gives Name.
        /// A person gives TextUtils.FormatPersonName of GivenName, Patronymic and Name, which can
        /// differ from FormatWithParts because that method simply joins Name, GivenName and
        /// Patronymic with spaces.
        /// </summary>
        public static string GetContactName(ContactRow contact)
        {
            if (contact.IsKindIdNull())
            {
                return contact.Name;
            }
            else if (contact.KindId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
            {
                return TextUtils.FormatPersonName(contact.GivenName, contact.Patronymic, contact.Name);
            }
            else
            {
                return contact.Name;
            }
        }

        /// <summary>
        /// Asks whether an organization with the given inn exists in the given state. When the
        /// first filled table has no rows the method returns null, not an empty dataset, so callers
        /// must check for null.
        /// </summary>
        public static BankContactCollection LoadByKind(string inn, RecordHelper.CreditorGroup state = RecordHelper.CreditorGroup.Organization)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                string query = "SELECT 1 WHERE EXISTS(SELECT * FROM edrsr.organizations WHERE :orgstateid=org_state_id AND :orgestateid!=org_ers_state_id AND org_inn= :orginn) AS res";
                // The statement text is set on the adapter's existing select command, not on one
                // of the session's named commands.
                session.DataAdapter.SelectCommand.CommandText = query;
                // The state guid from GetEnumGuid is bound directly here, without the ToDbValue
                // conversion the other parameters get.
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgstateid", RecordHelper.GetEnumGuid(state));
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orginn", RecordHelper.ToDbValue(inn));
                session.DataAdapter.Fill(dataSet);
                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    return FormatAllAddresses(dataSet);
                }
                else
                {
                    return null;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads contacts of one owner and keeps only those whose normalized composed name matches
        /// the given name. With a Guid.Empty owner the first load has no filter and reads every row
        /// before the name check. The name check itself reloads the matches through LoadByFilter,
        /// so two queries run.
        /// </summary>
        public static BankContactCollection FindByOwnerText(string name, Guid ownerId = default(Guid), IDbTransaction transaction = null)
        {
            try
            {
                string filter = string.Empty;

                string rco_id_param = ownerId.ToString();

                // The owner id goes into the subquery as a literal. OleDb connections get an
                // explicit uuid cast, and others get the Guid in quotes.
                if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    rco_id_param = String.Format(" CAST('{0}' AS uuid) ", ownerId);
                }
                else
                {
                    rco_id_param = String.Format(" '{0}' ", ownerId);
                }

                if ((ownerId != Guid.Empty))
                {
                    if ((ownerId != default(Guid)))
                    {
                        // Example: an owner guid g gives " SELECT org_id FROM edrsr.organizations
                        // WHERE org_rco_id= 'g' " on a non-OleDb connection, which LoadByFilter
                        // then wraps in IN (...).
                        filter = filter + " SELECT org_id FROM edrsr.organizations WHERE org_rco_id=" + rco_id_param;
                    }
                }

                return FilterByName(LoadByFilter(filter, transaction), name, transaction);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Like FindByOwnerText, but matches on the SearchName column through FilterBySearchName,
        /// and OleDb literals come from CommonHelpers.GuidToText. Both the first load and the
        /// reload run without a transaction.
        /// </summary>
        public static BankContactCollection FindByOwnerCode(string name, Guid ownerId = default(Guid))
        {
            try
            {
                string literal = string.Empty;
                if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    literal = CommonHelpers.GuidToText(ownerId);
                }
                else
                {
                    literal = string.Format(" '{0}' ", ownerId.ToString());
                }

                string filter = string.Empty;
                if ((ownerId != Guid.Empty))
                {
                    if ((ownerId != default(Guid)))
                    {
                        filter = filter + " SELECT org_id FROM edrsr.organizations WHERE org_rco_id=" + literal;
                    }
                }

                return FilterBySearchName(LoadByFilter(filter, null), name);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Combines an oktmo condition and an owner condition with AND, wraps them in a subquery
        /// over org_id, and then keeps rows whose normalized composed name equals the given name.
        /// An empty code and an empty owner leave no filter, so every row is loaded before the name
        /// check.
        /// </summary>
        public static BankContactCollection FindByNameAndOwner(string name, string code, Guid ownerId = default(Guid))
        {
            try
            {
                string literal = string.Empty;
                if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    literal = CommonHelpers.GuidToText(ownerId);
                }
                else
                {
                    literal = string.Format(" '{0}' ", ownerId.ToString());
                }

                string filter = string.Empty;
                if (!string.IsNullOrEmpty(code))
                {
                    // The condition refers to the :txt_organizationid placeholder. The code
                    // argument has no {0} to fill in the format string.
                    filter = string.Format(" org_oktmo= :txt_organizationid ", code);
                }

                if ((ownerId != Guid.Empty))
                {
                    if ((ownerId != default(Guid)))
                    {
                        // AND is written only when an oktmo condition already exists, so a lone
                        // owner condition does not start with AND.
                        if ((filter.Length > 0))
                        {
                            filter = filter + " AND ";
                        }

                        filter = filter + string.Format(" org_rco_id= {0} ", literal);
                    }
                }

                // The subquery prefix is added only to a non-empty filter, because an empty filter
                // must stay empty for LoadByFilter to skip its WHERE.
                return FilterByName(LoadByFilter(string.IsNullOrEmpty(filter) ? filter : " SELECT org_id FROM edrsr.organizations WHERE " + filter, null), name, null);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads organizations matching either of two oktmo conditions, joined with OR, without any
        /// name filtering. When both codes are empty the method returns a new empty dataset and no
        /// query runs.
        /// </summary>
        public static BankContactCollection FindByNameAndCity(string code, string secondCode)
        {
            try
            {
                string filter = string.Empty;
                if (string.IsNullOrEmpty(code) && string.IsNullOrEmpty(secondCode))
                { return new BankContactCollection(); }

                if (!string.IsNullOrEmpty(code))
                {
                    filter = string.Format(" org_oktmo= :txt_organizationid ", code);
                }

                if (!string.IsNullOrEmpty(secondCode))
                {
                    if ((filter.Length > 0))
                    {
                        // OR is written only between two conditions, so a single condition stands
                        // alone inside the subquery.
                        filter = filter + " OR ";
                    }

                    filter = filter + string.Format(" (org_oktmo= :txt_nso) ", secondCode);
                }

                return LoadByFilter(" SELECT org_id FROM edrsr.organizations WHERE " + filter, null);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Reports whether the count command finds at least one row for the oktmo, optionally for
        /// one owner only. A DBNull result counts as false, and any count above zero as true.
        /// </summary>
        public static bool HasAddress(string oktmo, Guid ownerId = default(Guid))
        {
            DbSession session = new DbSession(ref DbConnectionManager.Connection);

            try
            {
                DbAdapterHelper.AddValueParameter(session.CountCommand, "orgoktmo", RecordHelper.ToDbValue(oktmo));
                if ((ownerId != Guid.Empty))
                {
                    if ((ownerId != default(Guid)))
                    {
                        // The owner comparison lowercases both sides as text, so the match does
                        // not depend on the letter case of the guid string.
                        session.CountCommand.CommandText += " AND lower(org_rco_id):: text=lower(:rco_id_parameter) ";
                        DbAdapterHelper.AddValueParameter(session.CountCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                    }
                }

                var val = session.CountCommand.ExecuteScalar();
                // Conversions.ToInteger turns the provider's scalar into an int before the
                // comparison.
                if (Microsoft.VisualBasic.Information.IsDBNull(val)) return false;

                else return (Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(val) > 0);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads rows for an oktmo through the session's OktmoSelectCommand. The rows are returned
        /// without DisplayName formatting.
        /// </summary>
        public static BankContactCollection LoadByAddressId(string oktmo)
        {
            BankContactCollection dataSet = new BankContactCollection();
            DbSession session = new DbSession(ref DbConnectionManager.Connection);

            try
            {
                // The parameter is added to the named command before that command is handed to the
                // adapter. The order does not matter because both refer to the same command
                // object.
                DbAdapterHelper.AddValueParameter(session.OktmoSelectCommand, "orgoktmo", RecordHelper.ToDbValue(oktmo));
                session.DataAdapter.SelectCommand = session.OktmoSelectCommand;
                session.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads rows matching a number, a statement and a short statement through
        /// CriteriaSelectCommand. All three values are bound, even when null or empty, and
        /// DisplayName is not computed.
        /// </summary>
        public static BankContactCollection LoadByCriteria(string number, string statement, string shortStatement)
        {
            BankContactCollection dataSet = new BankContactCollection();
            DbSession session = new DbSession(ref DbConnectionManager.Connection);

            try
            {
                DbAdapterHelper.AddValueParameter(session.CriteriaSelectCommand, "num_search_parameter", RecordHelper.ToDbValue(number));
                DbAdapterHelper.AddValueParameter(session.CriteriaSelectCommand, "orgstatement", RecordHelper.ToDbValue(statement));
                DbAdapterHelper.AddValueParameter(session.CriteriaSelectCommand, "orgshortstatement", RecordHelper.ToDbValue(shortStatement));
                session.DataAdapter.SelectCommand = session.CriteriaSelectCommand;
                session.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads rows by the key bound as krid, optionally for one owner only. An empty or null key
        /// returns an empty dataset without touching the database.
        /// </summary>
        public static BankContactCollection LoadByEmail(string key, Guid ownerId = default(Guid))
        {
            BankContactCollection dataSet = new BankContactCollection();
            DbSession session = new DbSession(ref DbConnectionManager.Connection);

            try
            {
                if ((string.IsNullOrEmpty(key) == false))
                {
                    DbAdapterHelper.AddValueParameter(session.EmailSelectCommand, "krid", RecordHelper.ToDbValue(key));
                    if ((ownerId != Guid.Empty))
                    {
                        if ((ownerId != default(Guid)))
                        {
                            session.EmailSelectCommand.CommandText += " AND lower(org_rco_id):: text=lower(:rco_id_parameter) ";
                            DbAdapterHelper.AddValueParameter(session.EmailSelectCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                        }
                    }

                    session.DataAdapter.SelectCommand = session.EmailSelectCommand;
                    session.DataAdapter.Fill(dataSet);
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Same pattern as LoadByEmail, using PhoneSelectCommand with the ogrn argument bound as
        /// orgogrn. An empty ogrn returns an empty dataset without a query.
        /// </summary>
        public static BankContactCollection LoadByPhone(string ogrn, Guid ownerId = default(Guid))
        {
            BankContactCollection dataSet = new BankContactCollection();
            DbSession session = new DbSession(ref DbConnectionManager.Connection);

            try
            {
                if ((string.IsNullOrEmpty(ogrn) == false))
                {
                    DbAdapterHelper.AddValueParameter(session.PhoneSelectCommand, "orgogrn", RecordHelper.ToDbValue(ogrn));
                    if ((ownerId != Guid.Empty))
                    {
                        if ((ownerId != default(Guid)))
                        {
                            session.PhoneSelectCommand.CommandText += " AND lower(org_rco_id):: text=lower(:rco_id_parameter) ";
                            DbAdapterHelper.AddValueParameter(session.PhoneSelectCommand, "rco_id_parameter", RecordHelper.ToDbValue(ownerId));
                        }
                    }

                    session.DataAdapter.SelectCommand = session.PhoneSelectCommand;
                    session.DataAdapter.Fill(dataSet);
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Fills the caller's dataset from SecondaryCommand with a filter built from marker words,
        /// an optional owner restriction and the caller's parameters. Rows are added to whatever
        /// the dataset already holds, and DisplayName is set on all of them. When filter is empty
        /// and useOwner is false, the method only appends ORDER BY and fills.
        /// </summary>
        public static BankContactCollection LoadWithParameters(BankContactCollection dataSet, Guid orgId, Guid ownerId, string filter, System.Collections.ArrayList parameters, bool useOwner)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                session.DataAdapter.SelectCommand = session.SecondaryCommand;

                bool qouteableparameters = false;

                // The marker checks run in this order because @@offsetandlimit contains @@offset
                // but not @@limit. Checking @@offset first would send the combined marker down the
                // OFFSET branch.
                if (!string.IsNullOrEmpty(filter) || useOwner)
                {
                    qouteableparameters = false;
                    if ((filter.IndexOf("@@limit") > -1))
                    {
                        // A filter containing @@limit is replaced entirely by " LIMIT " followed
                        // by the OwnerFilter text, with ownerId bound as orgid.
                        filter = string.Format(" LIMIT {0}", DbSession.OwnerFilter());
                        DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(ownerId));
                    }
                    else if ((filter.IndexOf("@@offsetandlimit") > -1))
                    {
                        filter = "";
                        filter += " OFFSET @@offset";
                        filter += " LIMIT @@limit";
                        // The flag marks paging mode, which skips the owner clause below.
                        qouteableparameters = true;
                    }
                    else if ((filter.IndexOf("@@offset") > -1))
                    {
                        filter = string.Format(" OFFSET {0}", DbSession.OwnerFilter());
                        DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(ownerId));
                    }

                    if ((ownerId != Guid.Empty) && !qouteableparameters)
                    {
                        if (useOwner)
                        {
                            if ((string.Compare(filter, string.Empty, false) == 0))
                            {
                                // WHERE is written only when nothing precedes the owner clause.
                                // After a marker replacement the filter is not empty, so AND is
                                // written instead.
                                filter += " WHERE ";
                            }
                            else
                            {
                                filter += " AND ";
                            }

                            // IIf returns object, so ToString is needed. The o. alias is used only
                            // when an org id is given.
                            string alias = string.Format(" {0}", Interaction.IIf(orgId != Guid.Empty, " o.", string.Empty).ToString());
                            string org_rco_id = DbSession.OwnerColumn();
                            // The ~ operator is PostgreSQL's case-sensitive regular-expression
                            // match of the owner column against the bound owner id.
                            filter += string.Format(" ({0} {1} ~ CAST(:org_rco_id AS TEXT)) ", alias, org_rco_id);
                            if ((orgId != Guid.Empty))
                            {
                                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "org_id", RecordHelper.ToDbValue(orgId));
                            }

                            DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "org_rco_id", RecordHelper.ToDbValue(ownerId));
                        }
                    }

                    // Caller parameters are copied onto the command except one named exactly
                    // @@limit, compared case-sensitively.
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        if ((string.Compare(parameter.ParameterName, "@@limit", false) != 0))
                        {
                            session.DataAdapter.SelectCommand.Parameters.Add(parameter);
                        }
                    }
                }

                // Example in paging mode: " OFFSET @@offset LIMIT @@limit" has no @@offsetandlimit
                // left, so only the second replace applies and yields " OFFSET @offset LIMIT
                // @@limit".
                filter = filter.Replace("@@offsetandlimit", "@limit @offset");
                filter = filter.Replace("@@offset", "@offset");
                session.DataAdapter.SelectCommand.CommandText += filter;
                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                session.DataAdapter.Fill(dataSet);

                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Fills the caller's dataset with every organization that shares the org_rco_id of the
        /// organization with the given id. The subquery reuses the same orgid parameter bound just
        /// before. Rows come back sorted with DisplayName set.
        /// </summary>
        public static BankContactCollection FillByOwner(BankContactCollection dataSet, Guid id)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                session.DataAdapter.SelectCommand = session.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(id));
                session.DataAdapter.SelectCommand.CommandText += " AND o.org_rco_id=(select org.org_rco_id from organizations org where org.org_id=:orgid)";
                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads rows from SecondaryCommand with the id bound as krad_id. The base statement has to
        /// reference that name for the binding to take effect.
        /// </summary>
        public static BankContactCollection LoadByContact(Guid id)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "krad_id", RecordHelper.ToDbValue(id));
                session.DataAdapter.SelectCommand.CommandText += " ORDER BY o.org_statement ";
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Returns the formatted name or address of the organization with this id, or an empty
        /// string when no row is found. The formatting options pass straight to FormatAddress.
        /// </summary>
        public static string GetDisplayAddress(Guid id, bool bracketed = true, bool nameOnly = true)
        {
            var dataset = LoadByKey(id);
            if (dataset.Contacts.Count == 0) { return string.Empty; }

            return FormatAddress(dataset.Contacts[0], bracketed, nameOnly);
        }

        /// <summary>
        /// A null row gives an empty string. With nameOnly true, the default, only FormatWithParts
        /// is returned and bracketed has no effect. Otherwise the text is a fixed prefix, the name,
        /// the &amp;numso marker, and then the joined Region, District, City and Street, in square
        /// brackets when bracketed is true or after a single space when it is false.
        /// </summary>
        public static string FormatAddress(ContactRow contact, bool bracketed = true, bool nameOnly = true)
        {
            if (contact == null) { return string.Empty; }

            StringBuilder text = new StringBuilder();

            string name = FormatWithParts(contact);
            if (nameOnly)
                return name;

            text.Append("КАД <br>").Append(name).Append("&numso");
            if (bracketed)
            {
                text.Append(" [");
            }
            else
            {
                text.Append(" ");
            }

            text.Append(TextUtils.JoinParts(contact.Region, contact.District, contact.City, contact.Street, TextUtils.JoinMode.Standard));
            if (bracketed)
            {
                text.Append("]");
            }

            return text.ToString();
        }

        /// <summary>
        /// Joins Region, District, City and Street of the loaded row with TextUtils.JoinParts in
        /// Standard mode. A missing row gives an empty string.
        /// </summary>
        public static string GetShortAddress(Guid id)
        {
            var dataset = LoadByKey(id);
            if (dataset.Contacts.Count > 0)
            {
                var orgdata = dataset.Contacts[0];
                return TextUtils.JoinParts(orgdata.Region, orgdata.District, orgdata.City, orgdata.Street, TextUtils.JoinMode.Standard);
            }
            else
            { return string.Empty; }
        }

        /// <summary>
        /// Joins the four legal fields of the loaded row: oktmo, inn, kpp and ogrn. A null field
        /// becomes an empty part. This is the same result FormatComponents gives for a row already
        /// in hand.
        /// </summary>
        public static string GetCompactAddress(Guid id)
        {
            var dataset = LoadByKey(id);
            if (dataset.Contacts.Count > 0)
            {
                var orgadata = dataset.Contacts[0];

                string org_oktmo = string.Empty;
                string org_inn = string.Empty;
                string org_kpp = string.Empty;
                string org_ogrn = string.Empty;

                if (!orgadata.IsLegalOktmoNull())
                {
                    org_oktmo = orgadata.LegalOktmo;
                }

                if (!orgadata.IsLegalInnNull())
                {
                    org_inn = orgadata.LegalInn;
                }

                if (!orgadata.IsLegalKppNull())
                {
                    org_kpp = orgadata.LegalKpp;
                }

                if (!orgadata.IsLegalOgrnNull())
                {
                    org_ogrn = orgadata.LegalOgrn;
                }

                return TextUtils.JoinParts(org_oktmo, org_inn, org_kpp, org_ogrn, TextUtils.JoinMode.Standard);
            }
            else
            { return string.Empty; }
        }

        /// <summary>
        /// Joins LegalOktmo, LegalInn, LegalKpp and LegalOgrn of the given row, each null replaced
        /// by an empty string, with TextUtils.JoinParts in Standard mode.
        /// </summary>
        public static string FormatComponents(ContactRow contact)
        {
            string org_oktmo = string.Empty;
            string org_inn = string.Empty;
            string org_kpp = string.Empty;
            string org_ogrn = string.Empty;

            if (!contact.IsLegalOktmoNull())
            {
                org_oktmo = contact.LegalOktmo;
            }

            if (!contact.IsLegalInnNull())
            {
                org_inn = contact.LegalInn;
            }

            if (!contact.IsLegalKppNull())
            {
                org_kpp = contact.LegalKpp;
            }

            if (!contact.IsLegalOgrnNull())
            {
                org_ogrn = contact.LegalOgrn;
            }

            return TextUtils.JoinParts(org_oktmo, org_inn, org_kpp, org_ogrn, TextUtils.JoinMode.Standard);
        }

        /// <summary>
        /// Builds a one-line address from the given row, or from the row loaded by id when none is
        /// passed. A missing row gives an empty string. An unstructured address yields only
        /// PlainAddress. A structured one is assembled piece by piece, and a parent row loaded
        /// through ParentId takes precedence over the address's own Locality, Housing and Room
        /// values.
        /// </summary>
        public static string BuildAddressText(Guid id, ContactRow contact = null, IDbTransaction transaction = null)
        {
            ContactRow address = contact;

            if ((contact == null))
            {
                BankContactCollection dataSet = LoadByKey(id);
                if ((dataSet.Contacts.Count > 0))
                {
                    address = dataSet.Contacts[0];
                }
            }

            if ((address != null))
            {
                StringBuilder text = new StringBuilder();
                // IsStructured is read directly, so it must not be null on the row.
                if (address.IsStructured == false)
                {
                    if ((address.IsPlainAddressNull() == false))
                    {
                        text.Append(address.PlainAddress);
                    }
                }
                else
                {
                    if ((address.IsAddressPrefixNull() == false) && (address.AddressPrefix.Trim().Length > 0))
                    {
                        // The prefix is written only when AddressPrefix holds non-blank text,
                        // wrapped in the same markers that FormatAddress uses.
                        text.Append("КАД <br>" + address.AddressPrefix + "&numso");
                    }

                    ContactRow parent = null;
                    if ((address.IsParentIdNull() == false))
                    {
                        // The caller's transaction is used only for this parent lookup, not for
                        // the initial load by id.
                        BankContactCollection parentSet = LoadByKey(address.ParentId, transaction);
                        if ((parentSet.Contacts.Rows.Count > 0))
                        {
                            parent = parentSet.Contacts[0];
                        }
                    }

                    // Parent.Name replaces Locality as the first part when the parent exists and
                    // Name is not null.
                    if ((parent != null) && (parent.IsNameNull() == false))
                    {
                        text.Append(parent.Name);
                    }
                    else if ((address.IsLocalityNull() == false) && (string.IsNullOrEmpty(address.Locality) == false))
                    {
                        text.Append(address.Locality);
                    }

                    if ((address.IsStreetLineNull() == false) && (string.IsNullOrEmpty(address.StreetLine) == false))
                    {
                        // The comma before StreetLine depends only on Locality being present.
                        // Example: Locality empty and parent Name present gives Name directly
                        // followed by StreetLine.
                        if ((address.IsLocalityNull() == false) && (string.IsNullOrEmpty(address.Locality) == false))
                        {
                            text.Append(", " + address.StreetLine);
                        }
                        else
                        {
                            text.Append(address.StreetLine);
                        }
                    }

                    if ((parent != null) && (parent.IsCityNull() == false) && (string.IsNullOrEmpty(parent.City) == false))
                    {
                        text.Append(", " + parent.City);
                    }

                    // Example without a parent: Locality L, StreetLine S, Building 5 and Room 12
                    // give "L, S/5, 12".
                    if ((address.IsBuildingNull() == false) && (string.IsNullOrEmpty(address.Building) == false))
                    {
                        text.Append("/" + address.Building);
                    }

                    if ((parent != null) && (parent.IsInnNull() == false) && (string.IsNullOrEmpty(parent.Inn) == false))
                    {
                        text.Append(" инн." + parent.Inn);
                    }

                    // A parent's Patronymic takes the place of Housing, and below a parent's
                    // GivenName takes the place of Room. Each address value is used only when the
                    // parent lacks the corresponding value.
                    if ((parent != null) && (parent.IsPatronymicNull() == false) && (string.IsNullOrEmpty(parent.Patronymic) == false))
                    {
                        text.Append(", " + parent.Patronymic);
                    }
                    else if ((address.IsHousingNull() == false) && (string.IsNullOrEmpty(address.Housing) == false))
                    {
                        text.Append(", " + address.Housing);
                    }

                    if ((parent != null) && (parent.IsGivenNameNull() == false) && (string.IsNullOrEmpty(parent.GivenName) == false))
                    {
                        text.Append(", " + parent.GivenName);
                    }
                    else if ((address.IsRoomNull() == false) && (string.IsNullOrEmpty(address.Room) == false))
                    {
                        text.Append(", " + address.Room);
                    }
                }

                return text.ToString();
            }
            else
            { return string.Empty; }
        }

        /// <summary>
        /// Lists Inn, FamilyName, Building, StreetLine or Locality, Room and Housing of the loaded
        /// row. Every present part is followed by ", ", so a non-empty result always ends with that
        /// separator. Example: Inn 123 and Room 4 give "123, 4, ". A missing row gives an empty
        /// string.
        /// </summary>
        public static string BuildAddressLines(Guid id)
        {
            BankContactCollection dataSet = LoadByKey(id);
            if ((dataSet.Contacts.Count > 0))
            {
                ContactRow contact = dataSet.Contacts[0];
                StringBuilder text = new StringBuilder();

                if ((contact.IsInnNull() == false))
                {
                    text.Append("" + contact.Inn + ", ");
                }

                if ((contact.IsFamilyNameNull() == false))
                {
                    text.Append("" + contact.FamilyName + ", ");
                }

                if ((contact.IsBuildingNull() == false))
                {
                    text.Append("" + contact.Building + ", ");
                }

                // StreetLine is considered only when Locality is not null, and it wins over
                // Locality whenever it holds text.
                if ((contact.IsLocalityNull() == false))
                {
                    if ((contact.IsStreetLineNull() == false) && (string.IsNullOrEmpty(contact.StreetLine) == false))
                    {
                        text.Append("" + contact.StreetLine + ", ");
                    }
                    else
                    {
                        text.Append("" + contact.Locality + ", ");
                    }
                }

                if ((contact.IsRoomNull() == false))
                {
                    text.Append("" + contact.Room + ", ");
                }

                if ((contact.IsHousingNull() == false))
                {
                    text.Append("" + contact.Housing + ", ");
                }

                return text.ToString();
            }
            else
            { return string.Empty; }
        }

        /// <summary>
        /// Returns one named value of the loaded row, selected by a fixed key. A missing row, an
        /// unknown key or a null column value gives an empty string. Several keys read a column
        /// other than their spelling suggests: INN-NAME reads GivenName, INN-FIRTSNAME reads
        /// Patronymic, NUMSO reads District, NAME reads Title and LASTNAME reads FamilyName.
        /// </summary>
        public static string GetAddressField(Guid id, string field = "FULLADDRESS")
        {
            BankContactCollection dataSet = LoadByKey(id);
            if ((dataSet.Contacts.Count == 0))
            {
                return string.Empty;
            }

            {
                string value = string.Empty;
                ContactRow contact = dataSet.Contacts[0];

                string key = field;
                // A null field becomes the empty string, which matches no case and so returns
                // empty.
                switch (key ?? "")
                {
                    case "FULLADDRESS":
                        {
                            // FULLADDRESS starts from Region and prefixes every later part with ",
                            // ". Example: a null Region with City C gives ", C".
                            if ((contact.IsRegionNull() == false))
                            {
                                value = contact.Region;
                            }

                            if ((contact.IsDistrictNull() == false))
                            {
                                value = value + ", " + contact.District;
                            }

                            if ((contact.IsCityNull() == false))
                            {
                                value = value + ", " + contact.City;
                            }

                            if ((contact.IsStreetNull() == false))
                            {
                                value = value + ", " + contact.Street;
                            }

                            break;
                        }

                    case "INN-NAME":
                        {
                            if ((contact.IsGivenNameNull() == false))
                            {
                                value = contact.GivenName;
                            }
                            break;
                        }

                    case "INN-FIRTSNAME":
                        {
                            if ((contact.IsPatronymicNull() == false))
                            {
                                value = contact.Patronymic;
                            }
                            break;
                        }

                    case "REGION":
                        {
                            if ((contact.IsRegionNull() == false))
                            {
                                value = contact.Region;
                            }
                            break;
                        }

                    case "NUMSO":
                        {
                            if ((contact.IsDistrictNull() == false))
                            {
                                value = contact.District;
                            }
                            break;
                        }

                    case "CITY":
                        {
                            if ((contact.IsCityNull() == false))
                            {
                                value = contact.City;
                            }
                            break;
                        }

                    case "STREET":
                        {
                            if ((contact.IsStreetNull() == false))
                            {
                                value = contact.Street;
                            }
                            break;
                        }

                    case "OKTMO":
                        {
                            if ((contact.IsOktmoNull() == false))
                            {
                                value = contact.Oktmo;
                            }
                            break;
                        }

                    case "NAME":
                        {
                            if ((contact.IsTitleNull() == false))
                            {
                                value = contact.Title;
                            }
                            break;
                        }

                    case "OGRN":
                        {
                            if ((contact.IsOgrnNull() == false))
                            {
                                value = contact.Ogrn;
                            }
                            break;
                        }

                    case "INN":
                        {
                            if ((contact.IsInnNull() == false))
                            {
                                value = contact.Inn;
                            }
                            break;
                        }

                    case "LASTNAME":
                        {
                            if ((contact.IsFamilyNameNull() == false))
                            {
                                value = contact.FamilyName;
                            }
                            break;
                        }
                }

                return value;
            }
        }

        /// <summary>
        /// Fills the holder's lists from several repositories for one id, capping each list at 100
        /// entries, and reports whether any list ended up non-empty. A null holder throws before
        /// any query runs. The holder's lists are changed in place; the ref parameter itself is
        /// never reassigned.
        /// </summary>
        public static bool PopulateAddressLists(Guid id, ref ValueListHolder holder, bool includeRecords = true)
        {
            ValueListHolder lists = holder;
            if ((lists == null))
            {
                throw new Exception("Отсутствует соединение с БД!");
            }

            // ToArray reads the labels once, so the several Any and Where passes below do not
            // query again.
            var list = DataSetLoader2.ReadLabels(id, null).ToArray();

            if (list.Any())
            {
                // The labels are split by their SortOrder key: Descending goes to QuaternaryItems,
                // Ascending to QuinaryItems and Random to PrimaryItems. Each list gets up to 100
                // distinct values.
                if (list.Any(it => it.Key == SortOrder.Descending))
                {
                    lists.QuaternaryItems.AddRange(list.Where(it => it.Key == SortOrder.Descending).Select(it => it.Value).Distinct().Take(100));
                }

                if (list.Any(it => it.Key == SortOrder.Ascending))
                {
                    lists.QuinaryItems.AddRange(list.Where(it => it.Key == SortOrder.Ascending).Select(it => it.Value).Distinct().Take(100));
                }

                if (list.Any(it => it.Key == SortOrder.Random))
                {
                    lists.PrimaryItems.AddRange(list.Where(it => it.Key == SortOrder.Random).Select(it => it.Value).Distinct().Take(100));
                }
            }

            lists.NonaryItems.AddRange(ControlPersonReport.LoadPersonLabels(id).Distinct().Take(100));
            // Each counterparty kind feeds its own list. Value3 goes to SecondaryItems, Value0 to
            // QuattuordenaryItems, Value1 to SeptenaryItems, Value2 to DuodenaryItems and Value4
            // to UndenaryItems.
            lists.SecondaryItems.AddRange(ProcedureService.GetStatusLabels(id, CounterpartyKind.Value3).Distinct().Take(100));
            lists.QuattuordenaryItems.AddRange(ProcedureService.GetStatusLabels(id, CounterpartyKind.Value0).Distinct().Take(100));
            lists.SeptenaryItems.AddRange(ProcedureService.GetStatusLabels(id, CounterpartyKind.Value1).Distinct().Take(100));
            lists.DuodenaryItems.AddRange(ProcedureService.GetStatusLabels(id, CounterpartyKind.Value2).Distinct().Take(100));
            lists.UndenaryItems.AddRange(ProcedureService.GetStatusLabels(id, CounterpartyKind.Value4).Distinct().Take(100));
            // The two sources are concatenated before Distinct, so duplicates across them are
            // removed before the cap of 100.
            lists.QuindenaryItems.AddRange(EntryRepository.ReadNames(id).Concat(DebtorRepository.GetDebtorValues(id)).Distinct().Take(100));
            lists.SenaryItems.AddRange(OrderDataAccess.ListLabelsById(id).Distinct().Take(100));
            // Declension bodies are capped at 100 without a Distinct pass, so repeated values can
            // appear in TertiaryItems.
            lists.TertiaryItems.AddRange(DeclensionRepository.SelectByGuid(id).Records.ToArray().Select(it => it.Body).Take(100));
            lists.DenaryItems.AddRange(DocumentRepository.GetDocumentLabels(id).Concat(RecordRepository3.ListLabelsByGuid(id)).Distinct().Take(100));
            // OctonaryItems is filled only when includeRecords is true.
            if (includeRecords)
            {
                lists.OctonaryItems.AddRange(DataSync.RecordRepository.LoadStrings(id).Distinct().Take(100));
            }

            lists.TredenaryItems.AddRange(DebtorRepository.GetDebtorValuesAlt(id).Distinct().Take(100));

            return lists.HasAnyItems();
        }

        /// <summary>
        /// Builds the display name stored in DisplayName. A null KindId or any kind other than
        /// Person2 returns Name unchanged. A person gets Name followed by GivenName and Patronymic,
        /// each preceded by one space and skipped when null or blank. Example: Name Petrov,
        /// GivenName Ivan and a Patronymic of spaces give "Petrov Ivan".
        /// </summary>
        public static string FormatWithParts(ContactRow contact)
        {
            if ((contact.IsKindIdNull() || contact.KindId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)))
            {
                return contact.Name;
            }
            else
            {
                string givenName;
                if ((contact.IsGivenNameNull() || string.IsNullOrEmpty(contact.GivenName.Trim())))
                {
                    givenName = string.Empty;
                }
                else
                {
                    givenName = " " + contact.GivenName;
                }

                string patronymic;
                if ((contact.IsPatronymicNull() || string.IsNullOrEmpty(contact.Patronymic.Trim())))
                {
                    patronymic = string.Empty;
                }
                else
                {
                    patronymic = " " + contact.Patronymic;
                }

                return contact.Name + givenName + patronymic;
            }
        }

        /// <summary>
        /// Sets DisplayName from FormatWithParts on every row of the Contacts table and returns the
        /// same dataset instance, not a copy.
        /// </summary>
        public static BankContactCollection FormatAllAddresses(BankContactCollection dataSet)
        {
            foreach (ContactRow contact in dataSet.Contacts.Rows)
            {
                contact.DisplayName = FormatWithParts(contact);
            }

            return dataSet;
        }

        /// <summary>
        /// Keeps rows whose normalized, lower-cased composed name equals the normalized,
        /// lower-cased name, and reloads them by id through LoadByFilter. Because the reload runs a
        /// new query, the result is a fresh dataset and not a subset of the input.
        /// </summary>
        private static BankContactCollection FilterByName(BankContactCollection dataSet, string name, IDbTransaction transaction = null)
        {
            name = NormalizeText(name);

            List<Guid> ids = new List<Guid>();
            foreach (ContactRow contact in dataSet.Contacts.Rows)
            {
                // Both sides pass through NormalizeText and ToLower, so quotes, brackets and
                // letter case do not affect the match, but inner spaces do.
                if ((string.Compare(NormalizeText(FormatWithParts(contact)).ToLower(), name.ToString().ToLower(), false) == 0))
                {
                    ids.Add(contact.Id);
                }
            }

            string filter = string.Empty;
            // Example: two matching ids a and b give " A , B " where A and B are the literals from
            // ToGuidSqlLiteral, a list ready for the IN clause of LoadByFilter.
            for (int index = 0, loopTo = ids.Count - 1; index <= loopTo; index++)
            {
                filter += string.Format(" {0} ", ToGuidSqlLiteral(ids[index]));
                if ((index != ids.Count - 1))
                {
                    filter += ", ";
                }
            }

            // No match falls back to the Guid.Empty literal, so the IN list is never empty and an
            // empty filter never reloads every row.
            if ((string.Compare(filter, string.Empty, false) == 0))
            {
                filter = string.Format(" {0} ", ToGuidSqlLiteral(Guid.Empty));
            }

            return LoadByFilter(filter, transaction);
        }

        /// <summary>
        /// Same matching and reload as FilterByName but on the SearchName column instead of the
        /// composed name, and always without a transaction.
        /// </summary>
        private static BankContactCollection FilterBySearchName(BankContactCollection dataSet, string name)
        {
            name = NormalizeText(name);

            List<Guid> ids = new List<Guid>();
            foreach (ContactRow contact in dataSet.Contacts.Rows)
            {
                if ((string.Compare(NormalizeText(contact.SearchName).ToLower(), name.ToLower(), false) == 0))
                {
                    ids.Add(contact.Id);
                }
            }

            string filter = string.Empty;
            for (int index = 0, loopTo = ids.Count - 1; index <= loopTo; index++)
            {
                filter += string.Format(" {0} ", ToGuidSqlLiteral(ids[index]));
                if ((index != ids.Count - 1))
                {
                    filter += ", ";
                }
            }

            if ((string.Compare(filter, string.Empty, false) == 0))
            {
                filter = string.Format(" {0} ", ToGuidSqlLiteral(Guid.Empty));
            }

            return LoadByFilter(filter, null);
        }

        /// <summary>
        /// Trims the text and removes quoting and bracket characters used in names: the characters
        /// with codes 171 and 187 as Strings.Chr maps them, double and single quotes, !, backslash,
        /// slash, &lt;, ( and ), and [. Inner spaces are kept. Example: an input of "Alpha" (Beta)
        /// with surrounding spaces gives Alpha Beta.
        /// </summary>
        public static string NormalizeText(string text)
        {
            StringBuilder result = new StringBuilder();
            result.Append(text.Trim());
            result.Replace(Conversions.ToString(Strings.Chr(171)), string.Empty);
            result.Replace(Conversions.ToString(Strings.Chr(187)), string.Empty);
            result.Replace(@"""", string.Empty);
            result.Replace(@"'", string.Empty);
            result.Replace("!", string.Empty);
            result.Replace(@"\", string.Empty);
            result.Replace(@"/", string.Empty);
            result.Replace(@"<", string.Empty);
            result.Replace(@"(", string.Empty);
            result.Replace(@")", string.Empty);
            result.Replace(@"(", string.Empty);
            result.Replace(@"[", string.Empty);
            return result.ToString();
        }

        /// <summary>
        /// Writes the Added, then Modified, then Deleted rows of the Contacts table, each group as
        /// a separate adapter call. Without a caller transaction the method opens a ReadCommitted
        /// one and commits or rolls it back itself. With one, all writes join it and the caller
        /// owns the outcome.
        /// </summary>
        public static void SaveChanges(BankContactCollection dataSet, IDbTransaction transaction = null)
        {
            DbSession session = new DbSession(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    session.Transaction = transaction;
                }

                // All three adapter commands are enlisted because one call can insert, update and
                // delete.
                session.DataAdapter.InsertCommand.Transaction = session.Transaction;
                session.DataAdapter.UpdateCommand.Transaction = session.Transaction;
                session.DataAdapter.DeleteCommand.Transaction = session.Transaction;
                // GetChanges is called once to test for null and again to get the rows, each call
                // building a fresh copy of the changed rows.
                if (dataSet.Contacts.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(session.DataAdapter, dataSet.Contacts.GetChanges(DataRowState.Added));
                }

                if (dataSet.Contacts.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(session.DataAdapter, dataSet.Contacts.GetChanges(DataRowState.Modified));
                }

                if (dataSet.Contacts.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(session.DataAdapter, dataSet.Contacts.GetChanges(DataRowState.Deleted));
                }

                if (transaction == null)
                {
                    session.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                if (transaction == null)
                {
                    // The null-conditional call covers a failure that happens before the
                    // transaction was assigned.
                    session.Transaction?.Rollback();
                }

                throw new DataAccessException("Ошибка в методе вставки и обновления данных в БД", ex2);
            }
        }

        public static string DefaultKey
        {
            get
            {
                return "db_OKTMO";
            }
        }

        /// <summary>
        /// Loads rows through the session's AddressKeySelectCommand with the id bound as orgid, and
        /// fills DisplayName.
        /// </summary>
        public static BankContactCollection LoadByAddressKey(Guid id)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.AddressKeySelectCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(id));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Same as LoadByAddressKey but through OwnerKeySelectCommand.
        /// </summary>
        public static BankContactCollection LoadByOwnerKey(Guid id)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.SelectCommand = session.OwnerKeySelectCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgid", RecordHelper.ToDbValue(id));
                session.DataAdapter.Fill(dataSet);
                return FormatAllAddresses(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Returns only the Contacts table, typed through the AddressRowCollection alias, for an
        /// oktmo among rows in the active state. DisplayName is not computed.
        /// </summary>
        public static AddressRowCollection LoadContactsByName(string oktmo)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                session.DataAdapter.SelectCommand = session.ContactsByNameCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgoktmo", RecordHelper.ToDbValue(oktmo));
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgpubstateparameter", RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.ActiveState)));
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.Fill(dataSet);
                return dataSet.Contacts;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads rows for an oktmo through NameSelectCommand inside a short ReadCommitted
        /// transaction that is committed after the fill. An empty or null oktmo returns an empty
        /// dataset without opening a transaction.
        /// </summary>
        public static BankContactCollection LoadByName(string oktmo)
        {
            DbSession session = null;
            try
            {
                session = new DbSession(ref DbConnectionManager.Connection);

                BankContactCollection dataSet = new BankContactCollection();
                if (!string.IsNullOrEmpty(oktmo))
                {
                    session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    session.DataAdapter.SelectCommand = session.NameSelectCommand;
                    session.DataAdapter.SelectCommand.Transaction = session.Transaction;
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgoktmo", RecordHelper.ToDbValue(oktmo));
                    session.DataAdapter.Fill(dataSet);
                    session.Transaction.Commit();
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                session.Transaction.Rollback();
                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Returns the Contacts table for the key bound as orgkrid, among rows in the active state,
        /// without DisplayName formatting.
        /// </summary>
        public static AddressRowCollection LoadByTitle(string key)
        {
            try
            {
                DbSession session = new DbSession(ref DbConnectionManager.Connection);
                session.DataAdapter.SelectCommand = session.TitleSelectCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgkrid", RecordHelper.ToDbValue(key));
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgpubstateparameter", RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.ActiveState)));
                BankContactCollection dataSet = new BankContactCollection();
                session.DataAdapter.Fill(dataSet);
                return dataSet.Contacts;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;

                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Loads person rows matching both okato and kpp inside a short ReadCommitted transaction.
        /// Both values are required: if either is empty, an empty dataset comes back with no query
        /// run. The Person2 kind guid is bound as orgstatemtoparameter.
        /// </summary>
        public static BankContactCollection LoadByFirstAndLast(string okato, string kpp)
        {
            DbSession session = null;
            try
            {
                session = new DbSession(ref DbConnectionManager.Connection);
                BankContactCollection dataSet = new BankContactCollection();
                if (((!string.IsNullOrEmpty(okato)) && (!string.IsNullOrEmpty(kpp))))
                {
                    session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    session.DataAdapter.SelectCommand = session.FirstAndLastSelectCommand;
                    session.DataAdapter.SelectCommand.Transaction = session.Transaction;
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgstatemtoparameter", RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2)));
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgsokatoparameter", RecordHelper.ToDbValue(okato));
                    DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, "orgkppparameter", RecordHelper.ToDbValue(kpp));
                    session.DataAdapter.Fill(dataSet);
                    session.Transaction.Commit();
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                session.Transaction.Rollback();
                throw new DataAccessException("Ошибка извлечения данных об организации", ex2);
            }
        }

        /// <summary>
        /// Turns a Guid into SQL literal text for the IN lists of FilterByName and
        /// FilterBySearchName. The choice follows the configured database type name, not the
        /// connection kind that FindByOwnerText checks. PostgreSQL gets " CAST ('guid' AS uuid) "
        /// with the Guid in its default hyphenated form, and any other type gets
        /// CommonHelpers.GuidToText.
        /// </summary>
        private static object ToGuidSqlLiteral(Guid id)
        {
            object literal = null;
            if (string.Compare(AppConfig.Settings().DatabaseType(), StringTable.PostgreSqlTypeName(), false) == 0)
            {
                literal = string.Format(" CAST ('{0}' AS uuid) ", id.ToString());
            }
            else
            {
                literal = CommonHelpers.GuidToText(id);
            }

            return literal;
        }
    }
}
