/*
 * Reads and writes page rows of DocumentDataSet through an ItemAdapter built on the shared
 * DbConnectionManager.Connection, with a new adapter for each call. Loaders fill a new
 * DocumentDataSet from one of the adapter's commands, binding ids or names with
 * DbAdapterHelper.AddValueParameter. The finders and GetPageName call LoadPagesById or
 * LoadPagesByName and read only the first row. Writes open a ReadCommitted transaction, attach it
 * to the command they run, commit, and roll back on failure; InsertPageAndLink and
 * UpdatePageAndLink share one transaction with RecordLoader calls, and CreatePage and ChangePage
 * fill a row through FillPageRow before handing it to them. Failures inside try blocks are
 * rethrown as DataAccessException with the original exception as the inner exception.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess
{
	[ComVisible(true)]
	public class PageGateway
	{
		/// <summary>
		/// Shared by every call; in this class only LoadPagesById writes to it.
		/// </summary>
		private static log4net.ILog log = AmaCore.LogFactory.A();

		/// <summary>
		/// Fills a new DocumentDataSet from the adapter's SecondaryCommand with no parameters, so
		/// the result depends only on that command's text; connection and query errors surface as
		/// DataAccessException.
		/// </summary>
		public static DocumentDataSet LoadAllPages()
		{
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				// Records the exception in the Visual Basic runtime's error state before wrapping
				// it; every catch block in this file does the same.
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJw(), error);
			}
		}

		/// <summary>
		/// Loads the rows matching pageId through SelectCommand and logs a warning with the class
		/// name on each call. FindFirstPage, GetPageName, ExportPageText and ChangePage all go
		/// through here, so they log too.
		/// </summary>
		public static DocumentDataSet LoadPagesById(Guid pageId)
		{
			log.WarnFormat(StringTable.ue(), typeof(PageGateway).Name);
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				// The id passes through RecordHelper.ToDbValue before it is bound to the command.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(pageId)));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Returns the first row from LoadPagesById, or null when no row matches; with several
		/// matches only Rows[0] is used. A DataAccessException from the loader is wrapped a second
		/// time here.
		/// </summary>
		public static DocumentDataSet.DocumentRow FindFirstPage(Guid pageId)
		{
			try
			{
				DocumentDataSet data = LoadPagesById(pageId);
				bool flag = data.DocumentTable.Rows.Count > 0;
				DocumentDataSet.DocumentRow result;
				if (flag)
				{
					result = (DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0];
				}
				else
				{
					result = null;
				}
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Loads the rows bound to parentId through SelectItemCommand; ExportPageText uses this to
		/// list a page's children.
		/// </summary>
		public static DocumentDataSet LoadPagesByParent(Guid parentId)
		{
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectItemCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aJx(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Loads the rows matching name as bound, using the adapter's DeleteItemCommand as the
		/// select command; FindPageIdByName and GenerateUniquePageName use it to test whether a
		/// name is already taken.
		/// </summary>
		public static DocumentDataSet LoadPagesByName(string name)
		{
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.DeleteItemCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aAx(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Returns the Id of the first row for name, or Guid.Empty when there is none, so callers
		/// must treat Guid.Empty as not found.
		/// </summary>
		public static Guid FindPageIdByName(string name)
		{
			try
			{
				DocumentDataSet data = LoadPagesByName(name);
				bool flag = data.DocumentTable.Rows.Count == 0;
				Guid result;
				if (flag)
				{
					result = Guid.Empty;
				}
				else
				{
					result = ((DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0]).Id;
				}
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Binds both ids to ListItemCommand in this order before filling, and returns whatever
		/// rows that command yields for the pair.
		/// </summary>
		public static DocumentDataSet LoadPagesByTwoIds(Guid firstId, Guid secondId)
		{
			try
			{
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.ListItemCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aew(), error);
			}
		}

		/// <summary>
		/// Reads through UpdateItemCommand inside a ReadCommitted transaction that is committed
		/// right after Fill, so the transaction covers only this one read.
		/// </summary>
		public static DocumentDataSet LoadPagesWithCommit()
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				DocumentDataSet data = new DocumentDataSet();
				adapter.DataAdapter.SelectCommand = adapter.UpdateItemCommand;
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Fill(data);
				adapter.Transaction.Commit();
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJY(), error);
			}
		}

		/// <summary>
		/// Casts the value from DocumentTable.L to DocumentRow and stamps a new Guid Id on it.
		/// InsertPage and InsertPageAndLink return this Id after saving.
		/// </summary>
		public static DocumentDataSet.DocumentRow NewPageRow(DocumentDataSet data)
		{
			DocumentDataSet.DocumentRow row = (DocumentDataSet.DocumentRow)data.DocumentTable.L();
			row.Id = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Saves the Added rows of DocumentTable in one ReadCommitted transaction and returns the
		/// Id of the first Added row, for example the Guid set by NewPageRow.
		/// </summary>
		public static Guid InsertPage(DocumentDataSet data)
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				// GetChanges returns a new table on each call, and the next line queries data
				// again rather than reading the table passed here. With no Added rows GetChanges
				// returns null, and the call ends in DataAccessException.
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.DocumentTable.GetChanges(global::System.Data.DataRowState.Added));
				DocumentDataSet.DocumentRow added = (DocumentDataSet.DocumentRow)data.DocumentTable.GetChanges(global::System.Data.DataRowState.Added).Rows[0];
				adapter.Transaction.Commit();
				return added.Id;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJy(), error);
			}
		}

		/// <summary>
		/// Sends only the Modified rows of the whole dataset through DataAdapter.Update in one
		/// transaction, so Added and Deleted rows in data are ignored. With no Modified rows
		/// GetChanges returns null, Update rejects it, and the call ends in DataAccessException.
		/// </summary>
		public static void UpdatePage(DocumentDataSet data)
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(data.GetChanges(global::System.Data.DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJZ(), error);
			}
		}

		/// <summary>
		/// Deletes by pageId with the adapter's own DeleteCommand instead of a DataAdapter update,
		/// so no rows need to be loaded first.
		/// </summary>
		public static void DeletePage(Guid pageId)
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				adapter.DeleteCommand.Transaction = adapter.Transaction;
				// Instead of adding a parameter, this sets a member named by StringTable.ua on the
				// command's first existing parameter through late binding. DeleteCommand must
				// therefore already hold at least one parameter, or the indexer fails.
				NewLateBinding.LateSetComplex(RuntimeHelpers.GetObjectValue(((global::System.Collections.IList)adapter.DeleteCommand.Parameters)[0]), null, StringTable.ua(), new object[]
				{
					RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(pageId))
				}, null, null, false, true);
				adapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJz(), error);
			}
		}

		/// <summary>
		/// Returns the first matching row's Title, or an empty string when pageId matches nothing,
		/// so callers cannot tell a missing page from an empty title.
		/// </summary>
		public static string GetPageName(Guid pageId)
		{
			try
			{
				DocumentDataSet data = LoadPagesById(pageId);
				bool flag = data.DocumentTable.Rows.Count > 0;
				string result;
				if (flag)
				{
					result = ((DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0]).Title;
				}
				else
				{
					result = string.Empty;
				}
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJX(), error);
			}
		}

		/// <summary>
		/// Tries candidates for index 1 up to maxAttempts and returns the first one for which
		/// LoadPagesByName finds no row, running one query per candidate. Without brackets a
		/// candidate is baseName, StringTable.d and the index. With brackets it is baseName,
		/// StringTable.ajA, the index and StringTable.aB, except at index 1. If every candidate is
		/// taken, or maxAttempts is below 1, baseName is returned without being checked. For
		/// example, maxAttempts 3 with indices 1 and 2 taken returns the index-3 candidate.
		/// </summary>
		public static string GenerateUniquePageName(string baseName, int maxAttempts = 1000, bool useBrackets = false)
		{
			int limit = maxAttempts;
			int index = 1;
			for (;;)
			{
				bool flag = index > limit;
				if (flag)
				{
					break;
				}
				string text = string.Empty;
				bool flag2 = useBrackets;
				if (flag2)
				{
					text = baseName + StringTable.ajA() + Conversions.ToString(index) + StringTable.aB();
					bool flag3 = index == 1;
					if (flag3)
					{
						// Replaces the bracketed text built above with baseName plus
						// StringTable.aja, so the first attempt carries no index.
						text = baseName + StringTable.aja();
					}
				}
				else
				{
					text = baseName + StringTable.d() + Conversions.ToString(index);
				}
				bool flag4 = LoadPagesByName(text).DocumentTable.Rows.Count == 0;
				if (flag4)
				{
					return text;
				}
				index++;
			}
			return baseName;
		}

		/// <summary>
		/// Writes pageId's children to filePath: a StringTable.ajB header, then one line per child
		/// formatted with a running number from 1 and the child's Title. Returns true only when the
		/// page exists and has no children, in which case the file is created or truncated and left
		/// empty. An unknown pageId returns false and leaves the file alone. For example, two
		/// children give lines numbered 1 and 2 and a false result. File errors are not wrapped and
		/// surface as StreamWriter's own exceptions.
		/// </summary>
		public static bool ExportPageText(Guid pageId, string filePath)
		{
			DocumentDataSet data = LoadPagesById(pageId);
			bool flag = data.DocumentTable.Rows.Count > 0;
			bool result;
			if (flag)
			{
				DocumentDataSet.DocumentRow page = (DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0];
				global::System.IO.StreamWriter writer = new global::System.IO.StreamWriter(filePath);
				bool hasChildren = false;
				DocumentDataSet children = LoadPagesByParent(page.Id);
				int number = 1;
				bool flag3 = children.DocumentTable.Rows.Count > 0;
				if (flag3)
				{
					hasChildren = true;
					writer.WriteLine(StringTable.ajB());
					global::System.Collections.IEnumerator enumerator = default(global::System.Collections.IEnumerator);
					try
					{
						enumerator = children.DocumentTable.Rows.GetEnumerator();
						while (enumerator.MoveNext())
						{
							DocumentDataSet.DocumentRow child = (DocumentDataSet.DocumentRow)enumerator.Current;
							writer.WriteLine(StringTable.ajb(), number, child.Title);
							number++;
						}
					}
					finally
					{
						if (enumerator is global::System.IDisposable)
						{
							(enumerator as global::System.IDisposable).Dispose();
						}
					}
				}
				writer.Close();
				result = !hasChildren;
			}
			else
			{
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Inserts the Added page row and calls RecordLoader.InsertPairInTransaction with the new
		/// page id and parentId under one transaction, so both steps are saved or neither is;
		/// returns the new page id.
		/// </summary>
		public static Guid InsertPageAndLink(DocumentDataSet data, Guid parentId)
		{
			global::System.Data.IDbTransaction dbTransaction = null;
			try
			{
				// The transaction is opened on the shared connection before the adapter exists
				// because it must also be passed to RecordLoader, not only to the adapter's insert
				// command.
				dbTransaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = dbTransaction;
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.DocumentTable.GetChanges(global::System.Data.DataRowState.Added));
				Guid pageId = ((DocumentDataSet.DocumentRow)data.DocumentTable.GetChanges(global::System.Data.DataRowState.Added).Rows[0]).Id;
				RecordLoader.InsertPairInTransaction(pageId, parentId, dbTransaction);
				dbTransaction.Commit();
				return pageId;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				dbTransaction.Rollback();
				throw new DataAccessException(StringTable.ajC(), error);
			}
		}

		/// <summary>
		/// Saves the Modified rows, then calls RecordLoader.DeleteByGuidInTransaction and
		/// InsertPairInTransaction with parentId for the page in Rows[0]. All three steps share one
		/// transaction, so a failure in any of them rolls back the others.
		/// </summary>
		public static void UpdatePageAndLink(DocumentDataSet data, Guid parentId)
		{
			global::System.Data.IDbTransaction dbTransaction = null;
			try
			{
				dbTransaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				ItemAdapter adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = dbTransaction;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(data.GetChanges(global::System.Data.DataRowState.Modified));
				// Rows[0] is taken as the page being changed; ChangePage passes a dataset that
				// holds only the rows loaded for pageId.
				DocumentDataSet.DocumentRow page = (DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0];
				RecordLoader.DeleteByGuidInTransaction(page.Id, dbTransaction);
				RecordLoader.InsertPairInTransaction(page.Id, parentId, dbTransaction);
				dbTransaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				dbTransaction.Rollback();
				throw new DataAccessException(StringTable.ajc(), error);
			}
		}

		/// <summary>
		/// Loads pageId, overwrites its fields except Summary, which is copied back from the row
		/// itself, and saves the row with a new parent link; position is fixed at 4. When pageId
		/// matches no row the method returns without doing anything.
		/// </summary>
		public static void ChangePage(Guid pageId, string title, string author, Guid parentId, bool shared, Guid ownerId, string path = "word", bool flag = true, int size = 5)
		{
			DocumentDataSet data = LoadPagesById(pageId);
			bool hasRows = data.DocumentTable.Rows.Count > 0;
			if (hasRows)
			{
				DocumentDataSet.DocumentRow page = (DocumentDataSet.DocumentRow)data.DocumentTable.Rows[0];
				FillPageRow(page, title, page.Summary, author, shared, ownerId, path, flag, 4, size);
				UpdatePageAndLink(data, parentId);
			}
		}

		/// <summary>
		/// Builds a one-row DocumentDataSet whose row has a fresh Guid Id, fills it with the given
		/// values and position 4, and inserts it linked to parentId, returning the new id.
		/// </summary>
		public static Guid CreatePage(string title, string summary, string author, Guid parentId, bool shared, Guid ownerId, string path = "word", bool flag = true, int size = 5)
		{
			DocumentDataSet data = new DocumentDataSet();
			DocumentDataSet.DocumentRow page = NewPageRow(data);
			data.DocumentTable.A(page);
			FillPageRow(page, title, summary, author, shared, ownerId, path, flag, 4, size);
			return InsertPageAndLink(data, parentId);
		}

		/// <summary>
		/// OwnerId is written only when shared is true, so a non-shared page keeps whatever OwnerId
		/// the row already had. Locked is always set to true, and size is widened from int to long.
		/// </summary>
		private static void FillPageRow(DocumentDataSet.DocumentRow page, string title, string summary, string author, bool shared, Guid ownerId, string path = "word", bool flag = true, int position = 4, int size = 5)
		{
			page.Title = title;
			page.Summary = summary;
			page.Author = author;
			page.Shared = shared;
			bool isShared = shared;
			if (isShared)
			{
				page.OwnerId = ownerId;
			}
			page.Path = path;
			page.Locked = true;
			page.Position = position;
			page.Size = (long)size;
		}

		/// <summary>
		/// Binds value and pageId to ItemCountCommand and runs it under a transaction stored on the
		/// command rather than on the adapter, which is why commit and rollback go through
		/// ItemCountCommand.Transaction.
		/// </summary>
		public static void SetPageFlag(Guid pageId, bool value)
		{
			ItemAdapter adapter = null;
			try
			{
				adapter = new ItemAdapter(ref DbConnectionManager.Connection);
				adapter.ItemCountCommand.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				DbAdapterHelper.AddValueParameter(adapter.ItemCountCommand, StringTable.aDD(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(value)));
				DbAdapterHelper.AddValueParameter(adapter.ItemCountCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(pageId)));
				adapter.ItemCountCommand.ExecuteNonQuery();
				adapter.ItemCountCommand.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				adapter.ItemCountCommand.Transaction.Rollback();
				throw new DataAccessException(StringTable.ajD(), error);
			}
		}

		/// <summary>
		/// Looks up pageId's entry through RecordLoader and checks its a value against
		/// RecordQueries.ExcludedGuids, SystemGuids and ReservedGuids in that order. The first list
		/// that contains it decides Stage1, Stage2 or Stage3, so a value found in several lists
		/// gets the earliest stage. A missing entry or no match gives Stage0.
		/// </summary>
		public static global::AppointmentSync.ProcedureStage GetPageKind(Guid pageId)
		{
			ItemDataSet2.EntryRow entry = RecordLoader.FindRowByGuid(pageId);
			global::AppointmentSync.ProcedureStage result;
			bool flag = entry != null && System.Linq.Enumerable.Contains<Guid>(RecordQueries.ExcludedGuids, entry.a);
			if (flag)
			{
				result = global::AppointmentSync.ProcedureStage.Stage1;
			}
			else
			{
				bool flag2 = entry != null && System.Linq.Enumerable.Contains<Guid>(RecordQueries.SystemGuids, entry.a);
				if (flag2)
				{
					result = global::AppointmentSync.ProcedureStage.Stage2;
				}
				else
				{
					bool flag3 = entry != null && System.Linq.Enumerable.Contains<Guid>(RecordQueries.ReservedGuids, entry.a);
					if (flag3)
					{
						result = global::AppointmentSync.ProcedureStage.Stage3;
					}
					else
					{
						result = global::AppointmentSync.ProcedureStage.Stage0;
					}
				}
			}
			return result;
		}
	}
}
