/*
 * Reads and writes links between an owner and items through ProcedureAssignmentAdapter, always
 * over the shared DbConnectionManager.Connection. Loaders choose one of the adapter's prepared
 * commands as the select, bind a Guid, and fill a new TagSet. HasRelation and HasRelationByCode
 * reuse LoadByParent and then filter the result in memory. Writers come in pairs: the public
 * overload opens a ReadCommitted transaction on the shared connection, calls the overload that
 * takes a transaction, and then commits or rolls back, so the several writes of SyncLinks succeed
 * or fail together. Failures surface as DataAccessException, with the original exception as the
 * inner exception.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using App.Data;
using App.Data4;
using App.Resources;
using AmaCore;
using CreditorRegistry;

namespace DataSync
{

	[global::System.Runtime.InteropServices.ComVisible(true)]
	public class LinkRepository
{
		protected static log4net.ILog Log = log4net.LogManager.GetLogger(StringTable.aph());
		public static TagSet LoadAll()
		{
			try
			{
				// Each call builds a new adapter over the shared connection, which is passed by
				// reference. This loader binds no parameter, so it loads every row that
				// SecondaryCommand returns.
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(tags);
				return tags;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}


		/// <summary>
		/// Fills the set from the adapter's SelectCommand with parentId bound, then runs
		/// UpdateDisplayNames before any filtering. With returnAll true (the default), the filled
		/// set itself is returned. With false, only the rows that match the StringTable.api()
		/// filter expression are merged into a fresh TagSet.
		/// </summary>
		public static TagSet LoadSelected(Guid parentId, bool returnAll = true)
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.SelectCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(parentId));
				adapter.DataAdapter.Fill(tags);
				UpdateDisplayNames(tags);
				TagSet result;
				if (!returnAll)
				{
					result = new TagSet();
					result.Merge(tags.A.Select(StringTable.api()));
				}
				else
				{
					result = tags;
				}
				return result;
			} catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		/// <summary>
		/// Binds itemId and ownerId to the adapter's InsertCommand and executes it. A supplied
		/// transaction is attached to both the adapter and the command, so the insert takes part in
		/// the caller's transaction. With null, the insert runs without an explicit transaction.
		/// The ref parameter is not reassigned here.
		/// </summary>
		public static void InsertLink(Guid itemId, Guid ownerId, [global::System.Runtime.InteropServices.Optional] [global::System.Runtime.InteropServices.DefaultParameterValue(null)] ref global::System.Data.IDbTransaction transaction)
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				if (transaction != null)
				{
					adapter.Transaction = transaction;
					((AdapterBase)adapter).InsertCommand.Transaction = transaction;
				}
				DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(itemId));
				DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(ownerId));
				((AdapterBase)adapter).InsertCommand.ExecuteNonQuery();
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apJ(), ex);
			}
		}

		public static void InsertLink(Guid itemId, Guid ownerId)
		{
			// This overload runs the insert, and it opens and commits a transaction
			// of its own. It must not be called while another transaction is already open on the
			// shared connection.
			global::System.Data.IDbTransaction transaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
			try
			{
				InsertLink(itemId, ownerId, ref transaction);
				transaction.Commit();
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				// Rolls back the transaction this overload opened before rethrowing. The inner
				// overload has already wrapped the error in a DataAccessException, so that
				// exception becomes the inner exception of a second one.
				transaction.Rollback();
				throw new DataAccessException(StringTable.apj(), ex);
			}
		}

		/// <summary>
		/// Has no try/catch of its own, so exceptions pass straight up through SyncLinks to its
		/// outer overload, which rolls back and wraps them. The transaction is assigned even when
		/// it is null.
		/// </summary>
		private static void DeleteLink(Guid itemId, Guid ownerId, global::System.Data.IDbTransaction transaction)
		{
            ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
            adapter.Transaction = transaction;
			((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(itemId));
			DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(ownerId));
			((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
		}

		public static TagSet LoadByParent(Guid parentId)
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				// Runs the adapter's UpdateCommand as the select, with the parent id bound.
				// HasRelation and HasRelationByCode both depend on this result.
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(parentId));
				adapter.DataAdapter.Fill(tags);
				return tags;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		public static TagSet LoadByChild(global::System.Guid childId)
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				// Runs the adapter's InsertCommand as the select, binding childId under the same
				// parameter name that LoadByParent uses.
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(childId));
				adapter.DataAdapter.Fill(tags);
				return tags;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		public static void SyncLinks(TagSet oldTags, TagSet newTags, global::System.Guid ownerId)
        {
            // The transaction begins outside the try block, so a failure to begin it is neither
            // rolled back nor wrapped; it reaches the caller unchanged.
            global::System.Data.IDbTransaction transaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
            try
            {
                SyncLinks(oldTags, newTags, ownerId, transaction);
                transaction.Commit();
            }
            catch (global::System.Exception arg)
            {
                global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
                global::System.Exception ex = arg;
                transaction.Rollback();
                throw new DataAccessException(StringTable.apK(), ex);
            }
        }

		/// <summary>
		/// Pairs rows of the two sets by their A value and turns each change in E into a link write
		/// for ownerId inside the given transaction.
		/// </summary>
		public static void SyncLinks(TagSet oldTags, TagSet newTags, global::System.Guid ownerId, global::System.Data.IDbTransaction transaction)
        {
            global::System.Collections.ArrayList toDelete = new global::System.Collections.ArrayList();
            global::System.Collections.ArrayList toInsert = new global::System.Collections.ArrayList();
            // Only rows of oldTags drive the comparison, so rows that appear only in newTags are
            // ignored.
            foreach (TagSet.ItemRow oldRow in oldTags.A)
            {
                Guid oldRowId = oldRow.A;
                TagSet.ItemRow[] matches = global::System.Linq.Enumerable.ToArray(global::System.Data.TypedTableBaseExtensions.Where(newTags.A, (global::System.Func<TagSet.ItemRow, bool>)((TagSet.ItemRow candidate) => candidate.A == oldRowId)));
				// An old row is skipped when newTags has no row with its A value, or when it has
				// two or more such rows.
				if (matches.Length != 1)
                {
                    continue;
                }
                TagSet.ItemRow newRow;
                // Only a change in E produces work. A change from false to true queues an insert
                // of the new row's A, and a change from true to false queues a delete. For
                // example, if item X has E false in the old set and true in the new set, the
                // result is InsertLink(X, ownerId).
                if ((newRow = matches[0]).E != oldRow.E)
                {
                    if (newRow.E)
                    {
                        toInsert.Add(newRow.A);
                    }
                    else
                    {
                        toDelete.Add(newRow.A);
                    }
                }
            }
            // All deletes run before any insert, and every one uses the same transaction, so if a
            // write fails partway through, the caller's rollback undoes the earlier ones.
            foreach (object item in toDelete)
            {
                Guid itemId = (item == null) ? default(global::System.Guid) : ((global::System.Guid)item);
                DeleteLink(itemId, ownerId, transaction);
            }
            IEnumerator enumerator = toInsert.GetEnumerator();
			try
			{
                while (enumerator.MoveNext())
                {
                    object current = enumerator.Current;
                    Guid itemId = (current == null) ? default(Guid) : ((Guid)current);
                    InsertLink(itemId, ownerId, ref transaction);
                }
                return;
            }
            finally
            {
                // Matches what foreach does: the enumerator is disposed only if it implements
                // IDisposable.
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
        }

		public static void RemoveLinks(TagSet tags, global::System.Guid ownerId)
		{
			global::System.Data.IDbTransaction transaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
			try
			{
				RemoveLinks(tags, ownerId, transaction);
				transaction.Commit();
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				transaction.Rollback();
				throw new DataAccessException(StringTable.apK(), ex);
			}
		}

		public static void RemoveLinks(TagSet tags, global::System.Guid ownerId, global::System.Data.IDbTransaction transaction)
		{
            foreach (TagSet.ItemRow row in tags.A)
            {
                if (row.E)
                {
                    InsertLink(row.A, ownerId, ref transaction);
                }
            }
        }

		public static TagSet LoadUnchecked()
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				// Fills from the adapter's DeleteCommand, then SetSelection sets E to false on
				// every loaded row before the set is returned.
				adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
				adapter.DataAdapter.Fill(tags);
				SetSelection(tags, selected: false);
				return tags;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		private static void SetSelection(TagSet tags, bool selected)
		{
            foreach (TagSet.ItemRow row in tags.A)
            {
                row.E = selected;
            }
        }

		/// <summary>
		/// Binds ownerId and itemId as raw Guids to the count command. Any nonzero scalar, after
		/// conversion with Visual Basic's ToLong, counts as an existing link.
		/// </summary>
		public static bool LinkExists(global::System.Guid ownerId, global::System.Guid itemId)
		{
			ProcedureAssignmentAdapter adapter = null;
			try
			{
				adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				DbAdapterHelper.AddValueParameter(adapter.SelectUserProcedureCount, StringTable.CachedString754(), ownerId);
				DbAdapterHelper.AddValueParameter(adapter.SelectUserProcedureCount, StringTable.LocalText649(), itemId);
				adapter.DataAdapter.SelectCommand = adapter.SelectUserProcedureCount;
				return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToLong(adapter.DataAdapter.SelectCommand.ExecuteScalar()) != 0;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		public static bool HasRelation(global::System.Guid parentId, global::System.Guid itemId)
		{
			try
			{
				// Queries all links of parentId again through LoadByParent, then filters them in
				// memory with DataTable.Select, using a filter built from the apk() format and the
				// text of itemId. The result is true when at least one row matches. A failure
				// inside LoadByParent arrives already wrapped and is wrapped a second time.
				return LoadByParent(parentId).A.Select(global::System.String.Format(StringTable.apk(), itemId.ToString())).Length > 0;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		public static bool HasRelationByCode(global::System.Guid parentId, global::System.Guid itemId)
		{
			try
			{
				// Works like HasRelation but uses the apL() filter format. itemId is passed to
				// String.Format as a Guid, which gives the same text as ToString().
				return LoadByParent(parentId).A.Select(global::System.String.Format(StringTable.apL(), itemId)).Length > 0;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		public static TagSet LoadByOwner(global::System.Guid ownerId)
		{
			try
			{
				ProcedureAssignmentAdapter adapter = new ProcedureAssignmentAdapter(ref DbConnectionManager.Connection);
				TagSet tags = new TagSet();
				// Binds ownerId under the LocalText649 parameter name, which is the name
				// InsertLink uses for the item.
				adapter.DataAdapter.SelectCommand = adapter.SelectRelatedUserByProcedure;
				DbAdapterHelper.AddValueParameter(adapter.SelectRelatedUserByProcedure, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
				adapter.DataAdapter.Fill(tags);
				return tags;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apI(), ex);
			}
		}

		/// <summary>
		/// Rebuilds each row's d value from C, c and D with TextUtils.FormatPersonName, using an
		/// empty string in place of c when N() is true. The rows are changed in place, so the
		/// caller's TagSet itself is updated.
		/// </summary>
		public static void UpdateDisplayNames(TagSet tags)
        {
            IEnumerator<TagSet.ItemRow> enumerator = tags.A.GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    TagSet.ItemRow current = enumerator.Current;
					if (!current.N())
					{
						current.d = TextUtils.FormatPersonName(current.C, current.c, current.D);
					}
					else
					{
						current.d = TextUtils.FormatPersonName(current.C, string.Empty, current.D);
					}
                }
            }
			finally
			{
				if (enumerator != null)
				{
					enumerator.Dispose();
				}
			}
		}
	}
}
