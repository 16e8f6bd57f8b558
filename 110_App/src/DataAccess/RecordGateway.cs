/*
 * Reads and writes archive records through ArchiveCommands built on the shared
 * DbConnectionManager.Connection, with a new command set for each call. Loaders bind ids with
 * DbAdapterHelper.AddValueParameter and fill a new RecordData. Writers open a ReadCommitted
 * transaction, attach it to the commands they run, and commit; DeleteRecordTree spans three
 * adapters in one transaction. Failures are rethrown as DataAccessException carrying the original
 * exception.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess
{
	[ComVisible(true)]
	public class RecordGateway
	{
		private static log4net.ILog log = AmaCore.LogFactory.A();

		/// <summary>
		/// Loads the rows for recordId through SelectCommand and logs a warning with the class name
		/// on each call.
		/// </summary>
		public static RecordData LoadRecord(Guid recordId)
		{
			log.WarnFormat(StringTable.ue(), typeof(RecordGateway).Name);
			try
			{
				ArchiveCommands commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				RecordData data = new RecordData();
				commands.DataAdapter.SelectCommand = commands.SelectCommand;
				DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.aJQ(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJq(), error);
			}
		}

		/// <summary>
		/// Binds ownerId and parentId to ListCommand in that order and returns every row the
		/// command yields.
		/// </summary>
		public static RecordData LoadRecordsByTwoIds(Guid ownerId, Guid parentId)
		{
			try
			{
				ArchiveCommands commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				RecordData data = new RecordData();
				commands.DataAdapter.SelectCommand = commands.ListCommand;
				DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJR(), error);
			}
		}

		/// <summary>
		/// Loads by ownerId through FindCommand. Passing the caller's open transaction lets the
		/// read run inside it; with null, the command's transaction is left as ArchiveCommands set
		/// it.
		/// </summary>
		public static RecordData LoadRecordsInTransaction(Guid ownerId, global::System.Data.IDbTransaction transaction = null)
		{
			try
			{
				ArchiveCommands commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				RecordData data = new RecordData();
				commands.DataAdapter.SelectCommand = commands.FindCommand;
				if (transaction != null)
				{
					commands.DataAdapter.SelectCommand.Transaction = transaction;
				}
				DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJR(), error);
			}
		}

		/// <summary>
		/// Runs three statements keyed by recordId in one transaction, in this order:
		/// ArchiveCommands.DeleteCommand, the mail registry's UnlinkOriginalDocumentCommand, then
		/// the document adapter's UpdateCommand. A failure in any of them rolls back all three.
		/// </summary>
		public static void DeleteRecordTree(Guid recordId)
		{
			ArchiveCommands commands = null;
			global::System.Data.IDbTransaction transaction = null;
			try
			{
				commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				MailRegistryAdapter mailRegistry = new MailRegistryAdapter(ref DbConnectionManager.Connection);
				DocumentTableAdapter documents = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				// The transaction begins only after the three adapters are built; if construction
				// throws, transaction is still null, which is why the rollback below checks for
				// null.
				transaction = DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.DeleteCommand.Transaction = transaction;
				mailRegistry.UnlinkOriginalDocumentCommand.Transaction = transaction;
				documents.UpdateCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(commands.DeleteCommand, StringTable.aJQ(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				commands.DeleteCommand.ExecuteNonQuery();
				DbAdapterHelper.AddValueParameter(mailRegistry.UnlinkOriginalDocumentCommand, StringTable.aJr(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				mailRegistry.UnlinkOriginalDocumentCommand.ExecuteNonQuery();
				DbAdapterHelper.AddValueParameter(documents.UpdateCommand, StringTable.aJr(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				documents.UpdateCommand.ExecuteNonQuery();
				transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				if (transaction != null)
				{
					transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aJS(), error);
			}
		}

		/// <summary>
		/// Binds name and recordId to CountCommand and executes it as a non-query in its own
		/// transaction. The affected-row count is not checked, so an unknown recordId completes
		/// without error.
		/// </summary>
		public static void RenameRecord(Guid recordId, string name)
		{
			ArchiveCommands commands = null;
			try
			{
				commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				commands.Transaction = commands.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.CountCommand.Transaction = commands.Transaction;
				DbAdapterHelper.AddValueParameter(commands.CountCommand, StringTable.aJs(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
				DbAdapterHelper.AddValueParameter(commands.CountCommand, StringTable.aJQ(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				commands.CountCommand.ExecuteNonQuery();
				commands.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				commands.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJT(), error);
			}
		}

		/// <summary>
		/// Generates the new record id on the client, binds it with the ten supplied values to
		/// InsertCommand, and returns it after commit, so the caller gets the id without a second
		/// query.
		/// </summary>
		public static Guid InsertRecord(Guid ownerId, Guid parentId, Guid documentId, DateTime createdAt, DateTime modifiedAt, string fileName, long fileSize, byte[] content, byte[] extraContent, bool isActive)
		{
			ArchiveCommands commands = null;
			try
			{
				Guid recordId = Guid.NewGuid();
				commands = new ArchiveCommands(ref DbConnectionManager.Connection);
				commands.Transaction = commands.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.InsertCommand.Transaction = commands.Transaction;
				// recordId is bound as is, while every other value passes through
				// RecordHelper.ToDbValue first.
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJQ(), recordId);
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentId)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(documentId)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.adv(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(createdAt)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJt(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(modifiedAt)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJU(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fileName)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.abD(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fileSize)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJu(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(content)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJV(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(extraContent)));
				DbAdapterHelper.AddValueParameter(commands.InsertCommand, StringTable.aJv(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(isActive)));
				commands.InsertCommand.ExecuteNonQuery();
				commands.Transaction.Commit();
				return recordId;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				commands.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJW(), error);
			}
		}
	}
}
