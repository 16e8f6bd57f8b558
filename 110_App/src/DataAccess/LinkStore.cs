/*
 * Maintains link rows between an id and a linked id through ItemsAdapter instances on the shared
 * DbConnectionManager.Connection. Stand-alone writes open, commit and roll back their own
 * ReadCommitted transaction. The InTransaction variants only enlist their command in the caller's
 * transaction and leave commit, rollback and error wrapping to the caller. SyncLinks combines
 * those variants with LoadByParent in a single transaction so that the stored links for an id
 * match a selected list. Loads pick a select command, bind its parameters and fill a fresh
 * LinkDataSet, wrapping failures in DataAccessException.
 */
using System;
using System.Linq;
using System.Data;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace DataAccess
{
    /// <summary>
    /// Exposed to COM; every member that does work is static.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LinkStore
    {
        public LinkStore()
        {
        }

        /// <summary>
        /// Inserts one link row for id and linkedId in a new ReadCommitted transaction, committing
        /// on success and rolling back on failure.
        /// </summary>
        public static void InsertLink(Guid id, Guid linkedId)
        {
            ItemsAdapter adapter = null;
            try
            {
                adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.InsertCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.LinkedIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
                adapter.InsertCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.LinkInsertError(), ex);
            }
        }

        /// <summary>
        /// Inserts one link row inside the caller's transaction. There is no try, so exceptions
        /// reach the caller unwrapped and the caller has to roll back.
        /// </summary>
        public static void InsertLinkInTransaction(Guid id, Guid linkedId, IDbTransaction transaction)
        {
            var adapter = new ItemsAdapter(ref DbConnectionManager.Connection) { Transaction = transaction };
            adapter.InsertCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.LinkedIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
            adapter.InsertCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs the adapter's delete command for the id and linkedId pair in its own ReadCommitted
        /// transaction, so it removes a link rather than adding one. Failures are rolled back and
        /// wrapped with the link-remove message.
        /// </summary>
        public static void InsertReverseLink(Guid id, Guid linkedId)
        {
            ItemsAdapter adapter = null;
            try
            {
                adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.LinkedIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.LinkRemoveError(), ex);
            }
        }

        /// <summary>
        /// Counterpart of InsertLinkInTransaction that runs the delete command for the pair inside
        /// the caller's transaction, without catching exceptions.
        /// </summary>
        public static void InsertReverseLinkInTransaction(Guid id, Guid linkedId, IDbTransaction transaction)
        {
            new ItemsAdapter(ref DbConnectionManager.Connection);
            var adapter = new ItemsAdapter(ref DbConnectionManager.Connection) { Transaction = transaction };
            adapter.DeleteCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
            DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.LinkedIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
            adapter.DeleteCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Loads the links for id through LoadCommand; here id is bound directly, not through
        /// RecordHelper.ToDbValue.
        /// </summary>
        public static LinkDataSet LoadLinks(Guid id)
        {
            try
            {
                var adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                var links = new LinkDataSet();
                adapter.DataAdapter.SelectCommand = adapter.LoadCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), id);
                adapter.DataAdapter.Fill(links);
                return links;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LinkLoadError(), ex);
            }
        }

        /// <summary>
        /// Picks one of four select commands from byOwnerOnly and kind: with byOwnerOnly, only
        /// owner is bound; otherwise both owner and id are bound. kind is compared case-sensitively
        /// against two StringTable values. If it matches neither, no command or parameter is set
        /// here and the fill uses whatever select command the adapter already holds.
        /// </summary>
        public static LinkDataSet LoadFilteredLinks(Guid id, Guid owner, string kind, bool byOwnerOnly = false)
        {
            try
            {
                var adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                var links = new LinkDataSet();
                if (byOwnerOnly)
                {
                    if (Operators.CompareString(kind, StringTable.FirstLinkKind(), false) == 0)
                    {
                        adapter.DataAdapter.SelectCommand = adapter.FindByNameCommand;
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), owner);
                    }
                    else if (Operators.CompareString(kind, StringTable.CachedString971(), false) == 0)
                    {
                        adapter.DataAdapter.SelectCommand = adapter.UpdateItemCommand;
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), owner);
                    }
                }
                else
                {
                    if (Operators.CompareString(kind, StringTable.FirstLinkKind(), false) == 0)
                    {
                        adapter.DataAdapter.SelectCommand = adapter.FindByIdCommand;
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), owner);
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), id);
                    }
                    else if (Operators.CompareString(kind, StringTable.CachedString971(), false) == 0)
                    {
                        adapter.DataAdapter.SelectCommand = adapter.InsertItemCommand;
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), owner);
                        DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), id);
                    }
                }

                adapter.DataAdapter.Fill(links);
                return links;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LinkLoadError(), ex);
            }
        }

        /// <summary>
        /// Returns true when the scalar from DeleteItemCommand, bound with id and linkedId,
        /// converts to a number above zero.
        /// </summary>
        public static bool LinkExists(Guid id, Guid linkedId)
        {
            try
            {
                var adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.DeleteItemCommand, StringTable.IdParameter(), id);
                DbAdapterHelper.AddValueParameter(adapter.DeleteItemCommand, StringTable.LinkedIdParameter(), linkedId);
                return Conversions.ToLong(adapter.DeleteItemCommand.ExecuteScalar()) > 0L;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LinkLoadError(), ex);
            }
        }

        /// <summary>
        /// Makes the links stored for id match selected, all in one ReadCommitted transaction that
        /// is rolled back as a whole on any failure. The order matters: remove stale links, detach
        /// selected children from other parents under owner, then insert what remains in selected.
        /// </summary>
        public static void SyncLinks(Guid id, List<Guid> selected, List<Guid> current, Guid owner, bool removeMissing)
        {
            IDbTransaction transaction = null;
            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // With removeMissing, each id in current that is not selected has its link
                // deleted, and each id that is selected is removed from selected so it is not
                // inserted again; this modifies the caller's selected list. For current A, B and
                // selected B, C: the A link is deleted and selected shrinks to C. Without
                // removeMissing, every selected id is inserted, including ids already linked.
                if (removeMissing)
                {
                    foreach (var linkedId in current)
                    {
                        if (!selected.Contains(linkedId))
                        {
                            InsertReverseLinkInTransaction(id, linkedId, transaction);
                        }
                        else
                        {
                            selected.Remove(linkedId);
                        }
                    }
                }

                // Runs inside the same transaction, so the loaded links reflect the deletes above.
                var links = LoadByParent(owner, transaction);
                foreach (var link in links.Links)
                {
                    // Deletes any link under owner that joins a different parent to a child about
                    // to be linked, so after the sync such a child sits only under id.
                    if (!(link.ParentId == id) && selected.Contains(link.ChildId))
                    {
                        InsertReverseLinkInTransaction(link.ParentId, link.ChildId, transaction);
                    }
                }

                // Inserts come last, after any conflicting links are gone.
                foreach (var linkedId in selected)
                {
                    InsertLinkInTransaction(id, linkedId, transaction);
                }

                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction?.Rollback();
                throw new DataAccessException(StringTable.LinkSyncError(), ex);
            }
        }

        /// <summary>
        /// Loads the links for owner through CountCommand, enlisting the select in transaction when
        /// one is given; otherwise the fill runs outside any transaction.
        /// </summary>
        public static LinkDataSet LoadByParent(Guid owner, IDbTransaction transaction = null)
        {
            try
            {
                var adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                var links = new LinkDataSet();
                adapter.DataAdapter.SelectCommand = adapter.CountCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerParameter(), owner);
                adapter.DataAdapter.Fill(links);
                return links;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LinkLoadError(), ex);
            }
        }

        /// <summary>
        /// Loads links through ExistsCommand, with linkedId bound through RecordHelper.ToDbValue.
        /// </summary>
        public static LinkDataSet LoadChildren(Guid linkedId)
        {
            try
            {
                var adapter = new ItemsAdapter(ref DbConnectionManager.Connection);
                var links = new LinkDataSet();
                adapter.DataAdapter.SelectCommand = adapter.ExistsCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LinkedIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
                adapter.DataAdapter.Fill(links);
                return links;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.ChildLinkLoadError(), ex);
            }
        }

        /// <summary>
        /// Builds text with one numbered line per link, counting from 1: the number, a separator,
        /// the parent item's name, a name separator, the name of that item's record and a line
        /// separator. Each link triggers two more loads, and FetchByKey logs a warning every time.
        /// </summary>
        public static string DescribeLinks(LinkDataSet links)
        {
            var text = string.Empty;
            var number = 1;
            foreach (var link in links.Links)
            {
                // Takes the first item row for ParentId. An empty result throws, and because this
                // method has no try, that exception reaches the caller unwrapped.
                var item = TransactionalRowStore.FetchByKey(link.ParentId).Items[0];
                text = string.Concat(text, Conversions.ToString(number), StringTable.NumberSeparator(), item.Name);
                // Loads the record by the item's RecordId; only its first row's name is used.
                var record = RecordQueries.LoadByIdInTransaction(item.RecordId, (IDbTransaction)null, (IDbConnection)null);
                text = string.Concat(text, StringTable.NameSeparator(), record.Records[0].Name, StringTable.LineSeparator());
                number = checked(number + 1);
            }

            return text;
        }
    }
}
