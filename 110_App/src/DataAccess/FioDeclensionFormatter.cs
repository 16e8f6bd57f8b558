/*
 * Turns a debtor row into declined full-name forms, and reads and writes link rows through a
 * lookup adapter on the shared database connection. DeclineFioInfo picks one of two provider paths
 * depending on the row. DeclineFioStrings runs it with the default connection and no transaction,
 * then joins each case's name parts through FormatFio. DeclensionRepository reads data by choosing
 * one of the adapter's commands and filling a fresh PersonDataSet, and writes by running insert or
 * delete commands inside a ReadCommitted transaction. Every repository method rethrows a failure
 * as DataAccessException with the original as the inner exception.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Declension;

namespace DataAccess {
    /// <summary>
    /// StandardModule marks this as a VB module, so its members are reached without an instance,
    /// and ComVisible exposes it to COM clients.
    /// </summary>
    [global::Microsoft.VisualBasic.CompilerServices.StandardModule]
    [global::System.Runtime.InteropServices.ComVisible(true)]
    public sealed class FioDeclensionFormatter {
        /// <summary>
        /// Builds the declined name parts for one debtor. A null connection falls back to the
        /// shared DbConnectionManager.Connection. The transaction is passed only to the Create
        /// path, so the Build path runs without it.
        /// </summary>
        public static DeclensionFIOInfo DeclineFioInfo(global::DataSync.DebtorTable.DebtorRow row, IDbTransaction transaction = null, IDbConnection connection = null) {
            if (connection == null) {
                connection = global::App.Data4.DbConnectionManager.Connection;
            }

            // The provider is created anew on each call and then used through one of two
            // interfaces; if it does not implement the chosen one, the cast throws
            // InvalidCastException.
            global::PersonalPropertyReports.DeclensionProvider<DeclensionFIOInfo, Padezh> provider = global::PersonalPropertyReports.CaseFactory.Create(global::PersonalPropertyReports.RepositoryFactory.CreateRepository(connection));
            DeclensionFIOInfo info;
            // When row.Ck() is true, the name is built from the row's fields x, w and X, with the
            // negation of Y as the last argument; otherwise the provider loads it by row.an inside
            // the given transaction.
            if (row.Ck()) {
                info = ((global::PersonalPropertyReports.IQueryBuilder<DeclensionFIOInfo, Padezh>)provider).Build(row.x, row.w, row.X, !row.Y);
            } else {
                info = ((global::PersonalPropertyReports.IFactory<DeclensionFIOInfo>)provider).Create(row.an, transaction);
            }
            return info;
        }

        /// <summary>
        /// Always uses the default connection and no transaction, then flattens each of the six
        /// cases to one string.
        /// </summary>
        public static Declension<string> DeclineFioStrings(global::DataSync.DebtorTable.DebtorRow row) {
            DeclensionFIOInfo info = DeclineFioInfo(row, null, null);
            return new Declension<string> {
                Nominative = FormatFio(info.Nominative),
                Genitive = FormatFio(info.Genitive),
                Dative = FormatFio(info.Dative),
                Accusative = FormatFio(info.Accusative),
                Ablative = FormatFio(info.Ablative),
                Prepositional = FormatFio(info.Prepositional)};
        }

        /// <summary>
        /// Joins Lastname, Firstname and Middlename in that order with single spaces, skipping any
        /// that are null or empty, so no doubled or trailing spaces appear. Example: Lastname "L",
        /// Firstname "", Middlename "M" gives "L M", and all three empty gives "".
        /// </summary>
        public static string FormatFio(DeclensionFIO fio) {
            List<string> parts = new List<string>();
            if (!string.IsNullOrEmpty(fio.Lastname)) {
                parts.Add(fio.Lastname);
            }
            if (!string.IsNullOrEmpty(fio.Firstname)) {
                parts.Add(fio.Firstname);
            }
            if (!string.IsNullOrEmpty(fio.Middlename)) {
                parts.Add(fio.Middlename);
            }
            return string.Join(@" ", parts);
        }
    }

    /// <summary>
    /// Each method builds its own DebtorLookupAdapter on the shared connection, which is passed by
    /// reference, so the constructor is able to assign it.
    /// </summary>
    [ComVisible(true)]
    public class DeclensionRepository {
        /// <summary>
        /// Fills a new PersonDataSet from ListCommand, filtered by the idtemplateno parameter. Any
        /// failure, including adapter construction, is recorded by SetProjectError for the VB
        /// runtime and then rethrown as DataAccessException.
        /// </summary>
        public static global::CreditorRegistry.PersonDataSet SelectByGuid(Guid templateNoId) {
            try {
                global::App.Data.DebtorLookupAdapter adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.PersonDataSet result = new global::CreditorRegistry.PersonDataSet();
                adapter.DataAdapter.SelectCommand = adapter.ListCommand;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "idtemplateno", templateNoId);
                adapter.DataAdapter.Fill(result);
                return result;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new global::DataSync.DataAccessException("Ошибка в функции получения сущности TemplateNoView по указанному значению параметра @IdTemplateNo!", error);
            }
        }

        /// <summary>
        /// Follows the same pattern as SelectByGuid, but uses SecondaryCommand and adds no
        /// parameter.
        /// </summary>
        public static global::CreditorRegistry.PersonDataSet SelectAll() {
            try {
                global::App.Data.DebtorLookupAdapter adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.PersonDataSet result = new global::CreditorRegistry.PersonDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(result);
                return result;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new global::DataSync.DataAccessException("Ошибка в функции получения сущности TemplateNoView по указанному значению параметра @Id!", error);
            }
        }

        /// <summary>
        /// Uses FindCommand with the id parameter; InsertLinksIfMissing relies on this result to
        /// see which links already exist.
        /// </summary>
        public static global::CreditorRegistry.PersonDataSet SelectByOwner(Guid id) {
            try {
                global::App.Data.DebtorLookupAdapter adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.PersonDataSet result = new global::CreditorRegistry.PersonDataSet();
                adapter.DataAdapter.SelectCommand = adapter.FindCommand;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "id", id);
                adapter.DataAdapter.Fill(result);
                return result;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new global::DataSync.DataAccessException("Ошибка в функции получения сущности TemplateNoView по указанному значению параметра @Id!", error);
            }
        }

        /// <summary>
        /// Uses ExistsCommand with the id parameter; the result is a filled data set, not a
        /// boolean.
        /// </summary>
        public static global::CreditorRegistry.PersonDataSet SelectByKey(Guid id) {
            try {
                global::App.Data.DebtorLookupAdapter adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.PersonDataSet result = new global::CreditorRegistry.PersonDataSet();
                adapter.DataAdapter.SelectCommand = adapter.ExistsCommand;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "id", id);
                adapter.DataAdapter.Fill(result);
                return result;
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                throw new global::DataSync.DataAccessException("Ошибка в функции получения сущности TemplateNoView по указанному значению параметра @Id!", error);
            }
        }

        /// <summary>
        /// Inserts one link. With no transaction passed, it opens a ReadCommitted one and commits
        /// or rolls it back itself. With one passed, it only enlists the insert command and leaves
        /// commit or rollback to the caller.
        /// </summary>
        public static void InsertLink(Guid id, Guid templateNoId, IDbTransaction transaction = null) {
            // Created outside the try block, so an exception from the constructor escapes as is
            // and is not wrapped in DataAccessException.
            global::App.Data.DebtorLookupAdapter adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if (transaction == null) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                } else {
                    adapter.Transaction = transaction;
                }
                adapter.InsertCommand.Transaction = adapter.Transaction;
                // Both Guids go through RecordHelper.ToDbValue before being added, the same
                // conversion the other write methods use.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.InsertCommand, "id", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.InsertCommand, "idtemplateno", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(templateNoId)));
                adapter.InsertCommand.ExecuteNonQuery();
                if (transaction == null) {
                    adapter.Transaction.Commit();
                }
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                // Rolls back only when this method owns the transaction; a caller's transaction is
                // left untouched so the caller can decide what to do.
                if (transaction == null) {
                    adapter.Transaction?.Rollback();
                }
                throw new global::DataSync.DataAccessException("Ошибка в процедуре обновления сущности TemplateNoView!", error);
            }
        }

        /// <summary>
        /// Inserts a link for each Guid in templateNoIds that is not already among the existing
        /// links for id. All inserts share one transaction, so a failure on any item rolls back
        /// every insert from this call.
        /// </summary>
        public static void InsertLinksIfMissing(Guid id, IList templateNoIds) {
            global::App.Data.DebtorLookupAdapter adapter = null;
            try {
                // Existing links are read before the transaction starts and are not refreshed
                // inside the loop, so a Guid listed twice in templateNoIds and absent from
                // existing is inserted twice.
                global::CreditorRegistry.PersonDataSet existing = SelectByOwner(id);
                adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                Guid templateNoId = Guid.Empty;

                foreach (object item in templateNoIds) {
                    // A null item becomes Guid.Empty. An item of another type makes the unboxing
                    // cast throw InvalidCastException, which rolls back the whole batch.
                    templateNoId = item != null ? (Guid)item : default(Guid);
                    // A link counts as present when any row in existing.A has a equal to the
                    // current Guid.
                    if (!System.Linq.Enumerable.Any<global::CreditorRegistry.PersonDataSet.RecordRow>((IEnumerable<global::CreditorRegistry.PersonDataSet.RecordRow>)existing.A, row => row.a == templateNoId)) {
                        // A fresh adapter for each insert gives every insert its own command and
                        // parameters, while still sharing the outer adapter's transaction.
                        global::App.Data.DebtorLookupAdapter linkAdapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                        linkAdapter.Transaction = adapter.Transaction;
                        linkAdapter.InsertCommand.Transaction = linkAdapter.Transaction;
                        global::App.Data4.DbAdapterHelper.AddValueParameter(linkAdapter.InsertCommand, "id", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                        global::App.Data4.DbAdapterHelper.AddValueParameter(linkAdapter.InsertCommand, "idtemplateno", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(templateNoId)));
                        linkAdapter.InsertCommand.ExecuteNonQuery();
                    }
                }
                // Commits even when every Guid was already present and nothing was inserted.
                adapter.Transaction.Commit();
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                // The null checks cover a failure before the adapter or its transaction exist,
                // such as one inside SelectByOwner.
                adapter?.Transaction?.Rollback();
                throw new global::DataSync.DataAccessException("Ошибка в процедуре обновления сущности TemplateNoView!", error);
            }
        }

        /// <summary>
        /// Deletes one link by id and templateNoId in its own ReadCommitted transaction; unlike
        /// InsertLink, it cannot join a caller's transaction.
        /// </summary>
        public static void DeleteLink(Guid id, Guid templateNoId) {
            global::App.Data.DebtorLookupAdapter adapter = null;
            try {
                adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, "id", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, "idtemplateno", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(templateNoId)));
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter?.Transaction?.Rollback();
                throw new global::DataSync.DataAccessException("Ошибка в процедуре обновления сущности TemplateNoView!", error);
            }
        }

        /// <summary>
        /// Runs ReadCommand2 as a non-query with the Id and IDOWNER parameters in its own
        /// transaction, committing on success and rolling back on failure.
        /// </summary>
        public static void DeleteMapping(Guid id, Guid ownerId) {
            global::App.Data.DebtorLookupAdapter adapter = null;
            try {
                adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.ReadCommand2.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.ReadCommand2, "Id", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.ReadCommand2, "IDOWNER", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.ReadCommand2.ExecuteNonQuery();
                adapter.Transaction.Commit();
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter?.Transaction?.Rollback();
                throw new global::DataSync.DataAccessException("Ошибка в процедуре добавления новой сущности TemplateNoTypeLink!", error);
            }
        }

        /// <summary>
        /// Follows the same sequence as DeleteMapping, but runs ReadAllCommand.
        /// </summary>
        public static void DeleteMappingByKey(Guid id, Guid ownerId) {
            global::App.Data.DebtorLookupAdapter adapter = null;
            try {
                adapter = new global::App.Data.DebtorLookupAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.ReadAllCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.ReadAllCommand, "Id", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.ReadAllCommand, "IDOWNER", RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.ReadAllCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            } catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                Exception error = ex;
                adapter?.Transaction?.Rollback();
                throw new global::DataSync.DataAccessException("Ошибка в процедуре добавления новой сущности TemplateNoTypeLink!", error);
            }
        }
    }
}
