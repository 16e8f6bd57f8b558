/*
 * Reads and writes the asset-category rows of CreditorRegistry.ItemGroup through
 * App.Data.ItemQueryAdapter, and rethrows database failures caught inside its try blocks as
 * DataSync.DataAccessException. Query methods build a new adapter on each call, usually on the
 * shared DbConnectionManager.Connection, bind values with DbAdapterHelper.AddValueParameter, and
 * then either fill a new ItemGroup or run a scalar or non-query command. Write methods open,
 * commit and roll back their own ReadCommitted transaction, except when SaveChanges is handed the
 * caller's transaction. The filtered loaders splice filter text into the select command at marker
 * strings taken from StringTable, and AssignRowNumbers numbers loaded rows on two levels.
 */
namespace DataAccess
{
	/// <summary>
	/// ComVisible exposes the class to COM clients. COM creation needs the public parameterless
	/// constructor below, even though every member is static.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class BalanceRepository
	{
		/// <summary>
		/// The header and label constants contain &lt;br/&gt; line breaks, so they are meant for
		/// HTML output and should not be shown as plain text.
		/// </summary>
		public const string NonCurrentAssetsHeader = "I. Внеоборотные активы всего,<br/>в том числе:";
		public const string CurrentAssetsHeader = "II. Оборотные активы всего,<br/>в том числе:";
		public const string IncludingLabel = ",<br/>в том числе:";
		public const string TotalPropertyLabel = "Всего имущества";
		public const string ReferenceNotePrefix = "Справочно: ";
		/// <summary>
		/// A row-filter expression in DataColumn expression syntax that compares the group_id
		/// column against a fixed literal. It fits DataTable.Select or a DataView RowFilter, not
		/// SQL command text.
		/// </summary>
		public const string GroupIdFilter = "group_id = '00000001-0000-0000-0000-000000000000'";
		
		/// <summary>
		/// A shared static logger. LoadByOwner uses it to write its warning.
		/// </summary>
		private static log4net.ILog Log = global::AmaCore.LogFactory.GetLogger();
        
        /// <summary>
        /// The constructor sets no state, because every member of the class is static.
        /// </summary>
        public BalanceRepository()
		{
		}
		
		/// <summary>
		/// The new row has a fresh Guid Id but is not yet added to AssetCategory. The caller must
		/// add it to the table before GetChanges(Added) in InsertAdded or SaveChanges will see it.
		/// </summary>
		public static CreditorRegistry.ItemGroup.AssetCategoryRow NewRow(CreditorRegistry.ItemGroup data)
		{
            CreditorRegistry.ItemGroup.AssetCategoryRow row = data.AssetCategory.NewAssetCategoryRow();
			row.Id = System.Guid.NewGuid();
			return row;
		}
		
		/// <summary>
		/// Inserts only the rows of AssetCategory whose state is Added. Only the adapter's
		/// InsertCommand is enlisted in the transaction.
		/// </summary>
		public static void InsertAdded(CreditorRegistry.ItemGroup data)
		{
			global::App.Data.ItemQueryAdapter adapter = null;
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				// Runs on the shared connection. Failures before the transaction is assigned leave
				// nothing to roll back, which is why the catch checks adapter and Transaction for
				// null.
				adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				global::App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.AssetCategory.GetChanges(System.Data.DataRowState.Added));
				adapter.Transaction.Commit();
			}
			catch (System.Exception ex)
			{
				// Rolls back only a transaction this method opened. The original exception is kept
				// as the inner exception of the DataAccessException.
				if (!object.ReferenceEquals(adapter, null) && !object.ReferenceEquals(adapter.Transaction, null)) adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.InsertErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Sends Modified rows from the whole DataSet, not only AssetCategory, and returns the row
		/// count reported by DataAdapter.Update.
		/// </summary>
		public static int UpdateModified(CreditorRegistry.ItemGroup data)
		{
			global::App.Data.ItemQueryAdapter adapter = null;
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				System.Data.DataSet changes = data.GetChanges(System.Data.DataRowState.Modified);
				// GetChanges returns null when no row is Modified. In that case the count is 0 and
				// the empty transaction is still committed.
				int count = object.ReferenceEquals(changes, null) ? 0 : adapter.DataAdapter.Update(changes);
				adapter.Transaction.Commit();
				return count;
			}
			catch (System.Exception ex)
			{
				if (!object.ReferenceEquals(adapter, null) && !object.ReferenceEquals(adapter.Transaction, null)) adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.UpdateErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// With no connection passed, falls back to the shared DbConnectionManager.Connection. The
		/// connection is passed by ref, so the adapter constructor may swap the local reference.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadById(System.Guid id, System.Data.IDbConnection connection = null)
		{
			try
			{
				if (object.ReferenceEquals(connection, null))
				{
					connection = global::App.Data4.DbConnectionManager.Connection;
				}
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref connection);
				CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				// The same id is bound twice under two different parameter names, so both
				// placeholders in SecondaryCommand receive the same value.
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.IdParameterName(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Runs the same SecondaryCommand query as LoadById, but on the shared connection with the
		/// select enlisted in the caller's transaction. The transaction has to belong to that
		/// connection, or the command cannot run under it.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByIdInTransaction(System.Guid id, System.Data.IDbTransaction transaction)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.IdParameterName(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.SelectCommand.Transaction = transaction;
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Keeps the adapter's default select command but replaces its text with the StringTable
		/// query. Any parameters already on that command remain attached.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadAll(System.Data.IDbConnection connection = null)
		{
			try
			{
				if (object.ReferenceEquals(connection, null))
				{
					connection = global::App.Data4.DbConnectionManager.Connection;
				}
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref connection);
                CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand.CommandText = App.Resources.StringTable.SelectAllQuery();
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Same pattern as LoadAll, except it always uses the shared connection and runs a
		/// different StringTable query.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadAllRows()
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand.CommandText = App.Resources.StringTable.SelectAllRowsQuery();
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Uses ItemGroupTypeCommand. The short kind is bound under the kind parameter name and the
		/// id under the shared id name.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByKindAndId(short kind, System.Guid id)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.ItemGroupTypeCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.KindParameterName(), global::App.Data4.RecordHelper.ToDbValue(kind));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Sets the Value of two parameters that already exist on the adapter's own SelectCommand
		/// through VB late binding, by their StringTable names. It returns true when the scalar
		/// result converts to an integer greater than zero.
		/// </summary>
		public static bool ExistsByCode(System.Guid id, string code)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.SelectCommand.Parameters[App.Resources.StringTable.CachedString747()], null, App.Resources.StringTable.ValuePropertyName(), new object[] {global::App.Data4.RecordHelper.ToDbValue(id)}, null, null, false, true);
				Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.SelectCommand.Parameters[App.Resources.StringTable.CodeParameterName()], null, App.Resources.StringTable.ValuePropertyName(), new object[] {global::App.Data4.RecordHelper.ToDbValue(code)}, null, null, false, true);
				object result = adapter.SelectCommand.ExecuteScalar();
				// The returned value comes from this ExecuteScalar call. The variable result above
				// is not used.
				return Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(adapter.SelectCommand.ExecuteScalar()) > 0;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Logs a warning naming this class before each call, then loads by owner id.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByOwner(System.Guid ownerId)
		{
			Log.WarnFormat(App.Resources.StringTable.ObsoleteCallWarning(), typeof(BalanceRepository).Name);
			
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				// The cast picks the SelectCommand declared on DataSync.AdapterBase rather than a
				// same-named member on ItemQueryAdapter, and makes it the fill command.
				adapter.DataAdapter.SelectCommand = ((global::DataSync.AdapterBase)adapter).SelectCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadByOwnerErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Despite its name, binds the value under the owner parameter name. It deletes through
		/// AdapterBase's DeleteCommand inside its own transaction and returns the affected-row
		/// count from ExecuteNonQuery.
		/// </summary>
		public static int DeleteById(System.Guid ownerId)
		{
			global::App.Data.ItemQueryAdapter adapter = null;
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
				((global::DataSync.AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
				global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)adapter).DeleteCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
				int count = ((global::DataSync.AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
				return count;
			}
			catch (System.Exception ex)
			{
				if (!object.ReferenceEquals(adapter, null) && !object.ReferenceEquals(adapter.Transaction, null)) adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.DeleteErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Runs the adapter's InsertCommand property as a scalar query, not the DataAdapter's
		/// insert command. The single value is converted to long.
		/// </summary>
		public static long CountById(System.Guid id)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				System.Data.IDbCommand command = adapter.InsertCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(command, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(command, App.Resources.StringTable.IdParameterName(), global::App.Data4.RecordHelper.ToDbValue(id));
				return Microsoft.VisualBasic.CompilerServices.Conversions.ToLong(command.ExecuteScalar());
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// kind picks one of nine scalar commands. Kinds 1–4 and 9 bind both id and ownerId. Kinds
		/// 5–8 bind only id, so ownerId is ignored for them.
		/// </summary>
		public static double GetAmount(System.Guid id, System.Guid ownerId, byte kind)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				object result = null;
				// A kind outside 1–9 matches no case and leaves result null, so the method returns
				// 0 without touching the database. For example, GetAmount(id, owner, 0) returns
				// 0d.
				switch (kind)
				{
					case 1:
						System.Data.IDbCommand updateCommand = adapter.UpdateCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(updateCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						global::App.Data4.DbAdapterHelper.AddValueParameter(updateCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
						result = updateCommand.ExecuteScalar();
						break;
					case 2:
						System.Data.IDbCommand deleteCommand = adapter.DeleteCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(deleteCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						global::App.Data4.DbAdapterHelper.AddValueParameter(deleteCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
						result = deleteCommand.ExecuteScalar();
						break;
					case 3:
						System.Data.IDbCommand itemSumCommand3 = adapter.ItemSumCommand3;
						global::App.Data4.DbAdapterHelper.AddValueParameter(itemSumCommand3, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						global::App.Data4.DbAdapterHelper.AddValueParameter(itemSumCommand3, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
						result = itemSumCommand3.ExecuteScalar();
						break;
					case 4:
						System.Data.IDbCommand itemSumCommand4 = adapter.ItemSumCommand4;
						global::App.Data4.DbAdapterHelper.AddValueParameter(itemSumCommand4, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						global::App.Data4.DbAdapterHelper.AddValueParameter(itemSumCommand4, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
						result = itemSumCommand4.ExecuteScalar();
						break;
					case 5:
						System.Data.IDbCommand balanceCommand = adapter.AllItemsSumBalanceCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(balanceCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						result = balanceCommand.ExecuteScalar();
						break;
					case 6:
						System.Data.IDbCommand permanentCommand = adapter.AllItemsSumPermanentCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(permanentCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						result = permanentCommand.ExecuteScalar();
						break;
					case 7:
						System.Data.IDbCommand estimationCommand = adapter.AllItemsSumEstimationCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(estimationCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						result = estimationCommand.ExecuteScalar();
						break;
					case 8:
						System.Data.IDbCommand soldCommand = adapter.AllItemsSumSoldCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(soldCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						result = soldCommand.ExecuteScalar();
						break;
					case 9:
						System.Data.IDbCommand itSumCommand = adapter.AllItemsSumItSumCommand;
						global::App.Data4.DbAdapterHelper.AddValueParameter(itSumCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
						global::App.Data4.DbAdapterHelper.AddValueParameter(itSumCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
						result = itSumCommand.ExecuteScalar();
						break;
				}
				if (Microsoft.VisualBasic.Information.IsDBNull(result) || object.ReferenceEquals(result, null))
				{
					return 0d;
				}
				return Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(result);
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Loads through SecondaryCommand with an optional filter spliced into its text. The id is
		/// bound under IdParameterName before the filter and under the other name after it, so
		/// parameter order in the collection follows that sequence.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadFiltered(System.Guid id, string filter, System.Collections.ArrayList parameters)
		{
			global::App.Data.ItemQueryAdapter adapter;
			CreditorRegistry.ItemGroup data;
			System.Collections.IEnumerator enumerator = default(System.Collections.IEnumerator);
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.IdParameterName(), global::App.Data4.RecordHelper.ToDbValue(id));
				// VB string comparison treats null the same as an empty string. An empty or null
				// filter therefore skips the splice, and parameters is then never enumerated.
				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(filter, string.Empty, false) != 0)
				{
					try
					{
						// Each element must be an IDbDataParameter. Any other type fails the cast
						// and surfaces as DataAccessException.
						enumerator = parameters.GetEnumerator();
						while (enumerator.MoveNext())
						{
							System.Data.IDbDataParameter parameter = ((System.Data.IDbDataParameter)(enumerator.Current));
							adapter.DataAdapter.SelectCommand.Parameters.Add(parameter);
						}
					}
					finally
					{
						if (enumerator is System.IDisposable)
						{
							(enumerator as System.IDisposable).Dispose();
						}
					}
					// Both placeholder substitutions and the suffix are applied to the caller's
					// filter text before it is inserted.
					filter = filter.Replace(App.Resources.StringTable.FilterPlaceholder(), App.Resources.StringTable.FilterReplacement());
					filter = filter.Replace(App.Resources.StringTable.SecondFilterPlaceholder(), App.Resources.StringTable.SecondFilterReplacement());
					filter += App.Resources.StringTable.FilterSuffix();
					// The filter is inserted directly in front of the WHERE marker. If the marker
					// is absent, IndexOf gives -1 and Insert throws ArgumentOutOfRangeException.
					adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText.Insert(adapter.DataAdapter.SelectCommand.CommandText.IndexOf(App.Resources.StringTable.WhereInsertMarker()), filter);
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				// Clearing after Fill detaches the caller's parameter objects from this command,
				// so they can be added to another command later.
				adapter.DataAdapter.SelectCommand.Parameters.Clear();
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Builds an Int32 parameter holding the enum's integer value and passes the StringTable
		/// status filter to LoadFilteredOrdered.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByStatus(System.Guid id, global::App.Data4.RecordHelper.AssetsType status)
		{
			string filter = App.Resources.StringTable.StatusFilterText();
			System.Collections.ArrayList parameters = new System.Collections.ArrayList();
			System.Data.IDbDataParameter parameter = global::App.Data4.ProviderParameterFactory.CreateTypedParameter(App.Resources.StringTable.StatusParameterName(), System.Data.DbType.Int32);
			parameter.Value = (int)status;
			parameters.Add(parameter);
			return LoadFilteredOrdered(id, filter, parameters);
		}
		
		/// <summary>
		/// Formats the filter template with one StringTable argument. It passes an empty parameter
		/// list, so the filter needs no bound values.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadFormatted(System.Guid id)
		{
			string filter = string.Format(App.Resources.StringTable.FormattedFilterTemplate(), App.Resources.StringTable.FormattedFilterArgument());
			return LoadFilteredOrdered(id, filter, new System.Collections.ArrayList());
		}
		
		/// <summary>
		/// Passes referenceId as a Guid-typed parameter together with the reference filter text.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByReference(System.Guid id, System.Guid referenceId)
		{
			string filter = App.Resources.StringTable.ReferenceFilterText();
			System.Collections.ArrayList parameters = new System.Collections.ArrayList();
			System.Data.IDbDataParameter parameter = global::App.Data4.ProviderParameterFactory.CreateTypedParameter(App.Resources.StringTable.ReferenceParameterName(), System.Data.DbType.Guid);
			parameter.Value = referenceId;
			parameters.Add(parameter);
			return LoadFilteredOrdered(id, filter, parameters);
		}
		
		/// <summary>
		/// Like LoadFiltered, but both id parameters are bound before any caller parameters, and a
		/// non-empty filter also adds ordering text. An empty filter leaves the command text
		/// unchanged, with no extra ordering.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadFilteredOrdered(System.Guid id, string filter, System.Collections.ArrayList parameters)
		{
			global::App.Data.ItemQueryAdapter adapter;
			CreditorRegistry.ItemGroup data;
			System.Collections.IEnumerator enumerator = default(System.Collections.IEnumerator);
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.IdParameterName(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(filter, string.Empty, false) != 0)
				{
					try
					{
						enumerator = parameters.GetEnumerator();
						while (enumerator.MoveNext())
						{
							System.Data.IDbDataParameter parameter = ((System.Data.IDbDataParameter)(enumerator.Current));
							adapter.DataAdapter.SelectCommand.Parameters.Add(parameter);
						}
					}
					finally
					{
						if (enumerator is System.IDisposable)
						{
							(enumerator as System.IDisposable).Dispose();
						}
					}
					filter = filter.Replace(App.Resources.StringTable.FilterPlaceholder(), App.Resources.StringTable.FilterReplacement());
					filter = filter.Replace(App.Resources.StringTable.SecondFilterPlaceholder(), App.Resources.StringTable.SecondFilterReplacement());
					filter += App.Resources.StringTable.FilterSuffix();
					// Each insert position is read from the command text as it stands at that
					// insert, so the ORDER BY insertion lands at the marker's offset in the text
					// after the filter was added. If either marker
					// is missing, IndexOf returns -1 and Insert throws
					// ArgumentOutOfRangeException, which is rethrown as DataAccessException.
					adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText.Insert(adapter.DataAdapter.SelectCommand.CommandText.IndexOf(App.Resources.StringTable.OrderedInsertMarker()), App.Resources.StringTable.OrderedFilterPrefix() + filter);
					adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText.Insert(adapter.DataAdapter.SelectCommand.CommandText.IndexOf(App.Resources.StringTable.OrderByMarker()), App.Resources.StringTable.OrderByInsertText());
				}
				adapter.DataAdapter.Fill(data);
				// Clearing detaches the caller's parameters after Fill, as in LoadFiltered.
				adapter.DataAdapter.SelectCommand.Parameters.Clear();
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// The ids in excludedIds are appended to the end of ItemGroupExcludeIdCommand's text as
		/// formatted literals, not as bound parameters.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByIds(System.Guid id, System.Collections.Generic.List<System.Guid> excludedIds)
		{
			global::App.Data.ItemQueryAdapter adapter;
			CreditorRegistry.ItemGroup data;
			System.Text.StringBuilder builder;
			System.Collections.Generic.List<System.Guid>.Enumerator enumerator = default(System.Collections.Generic.List<System.Guid>.Enumerator);
			try
			{
				adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.ItemGroupExcludeIdCommand;
				
				// A null or empty list leaves the command text unchanged, so only the id parameter
				// applies.
				if (excludedIds != null && excludedIds.Count > 0)
				{
					builder = new System.Text.StringBuilder();
					
					{
						enumerator = excludedIds.GetEnumerator();
                        System.Guid excludedId;
						while (enumerator.MoveNext())
						{
							excludedId = enumerator.Current;
							// Each id is formatted with IdListItemFormat, so the format string
							// alone decides the separators and wrapping around each Guid text.
							builder.AppendFormat(App.Resources.StringTable.IdListItemFormat(), global::AmaCore.CommonHelpers.GuidToText(excludedId));
						}
					}
					
					System.Data.IDbCommand command = adapter.DataAdapter.SelectCommand;
					System.Data.IDbCommand current = command;
					// The built list goes after whatever text the command already holds. The
					// command text has to end at the point where the list belongs.
					command.CommandText = current.CommandText + builder.ToString();
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Loads by id, drops the first filled row, and numbers the rest. This depends on
		/// SecondaryCommand returning the row to drop first.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadDescendants(System.Guid id)
		{
			CreditorRegistry.ItemGroup data = LoadById(id);
			// Rows.RemoveAt removes the row from the table rather than marking it Deleted, so
			// SaveChanges will not delete it in the database. An empty result throws here, outside
			// any try, without a DataAccessException wrapper.
			data.AssetCategory.Rows.RemoveAt(0);
			AssignRowNumbers(data);
			return data;
		}
		
		/// <summary>
		/// Numbers rows depth-first on two levels, with each child following its parent. For
		/// example, top rows A (children a1, a2) and B (no children) get A=1, a1=2, a2=3, B=4.
		/// </summary>
		public static void AssignRowNumbers(CreditorRegistry.ItemGroup data)
		{
			int number = 0;
			// Top-level rows are selected and sorted by the StringTable filter and sort field.
			// Rows matched by neither the top-level nor a child filter get no number.
			System.Data.DataRow[] topRows = data.AssetCategory.Select(App.Resources.StringTable.TopLevelFilter(), App.Resources.StringTable.SortOrderField());
			for (int i = 0; i < topRows.Length; i++)
			{
				CreditorRegistry.ItemGroup.AssetCategoryRow row = ((CreditorRegistry.ItemGroup.AssetCategoryRow)(topRows[i]));
				number ++;
				row.RowNumber = number;
				// Children are selected by matching the parent's Id, formatted with a StringTable
				// Guid format, inside the child filter template.
				System.Data.DataRow[] childRows = data.AssetCategory.Select(string.Format(App.Resources.StringTable.ChildFilterFormat(), row.Id.ToString(App.Resources.StringTable.CachedString961())), App.Resources.StringTable.ChildSortOrder());
				for (int j = 0; j < childRows.Length; j++)
				{
					CreditorRegistry.ItemGroup.AssetCategoryRow child = ((CreditorRegistry.ItemGroup.AssetCategoryRow)(childRows[j]));
					number ++;
					child.RowNumber = number;
					// Prefixes four spaces on every call, so numbering the same data twice gives
					// eight. Changing Name also moves Unchanged rows to Modified, and SaveChanges
					// would then write the indented names.
					child.Name = (new string(' ', 4)) + child.Name;
				}
			}
		}
		
		/// <summary>
		/// A subgroup row is looked up by its GroupId, so it gets the same categories as its parent
		/// group.
		/// </summary>
		public static global::App.Data4.RecordHelper.PropertyCategory[] GetPermittedTypes(CreditorRegistry.ItemGroup.AssetCategoryRow row)
		{
			System.Guid groupId = row.Id;
			if (row.IsSubgroup)
			{
				groupId = row.GroupId;
			}
			return GetPermittedTypesById(groupId);
		}
		
		/// <summary>
		/// Maps a group Guid to its allowed property categories by comparing it with the Guids of
		/// known AssetGroup values.
		/// </summary>
		public static global::App.Data4.RecordHelper.PropertyCategory[] GetPermittedTypesById(System.Guid id)
		{
			System.Guid groupId = id;
			global::App.Data4.RecordHelper.PropertyCategory[] categories;
			// Buildings, land plots and insulated spaces allow four categories, including shared
			// ownership.
			if (groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Buildings) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.LandPlot) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.InsulatedSpace))
			{
				categories = new global::App.Data4.RecordHelper.PropertyCategory[] {global::App.Data4.RecordHelper.PropertyCategory.Individual, global::App.Data4.RecordHelper.PropertyCategory.SharedOwnership, global::App.Data4.RecordHelper.PropertyCategory.JointOwnership, global::App.Data4.RecordHelper.PropertyCategory.Leased};
			}
			else if (groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Constructions))
			{
				// Constructions allow the same set without shared ownership.
				categories = new global::App.Data4.RecordHelper.PropertyCategory[] {global::App.Data4.RecordHelper.PropertyCategory.Individual, global::App.Data4.RecordHelper.PropertyCategory.JointOwnership, global::App.Data4.RecordHelper.PropertyCategory.Leased};
			}
			else if (groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.FixedAssets) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Transport) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Equipment) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Others) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.Resources) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.ExtrafloatingOthers) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.FloatingOthers) || groupId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.AssetGroup.FinishedProducts))
			{
				// The listed movable and floating groups allow only Individual and Other.
				categories = new global::App.Data4.RecordHelper.PropertyCategory[] {global::App.Data4.RecordHelper.PropertyCategory.Individual, global::App.Data4.RecordHelper.PropertyCategory.Other};
			}
			else
			{
				// Any other Guid gets an empty array rather than null, so callers can iterate it
				// without a null check.
				categories = new global::App.Data4.RecordHelper.PropertyCategory[] {};
			}
			return categories;
		}
		
		/// <summary>
		/// Fills from AllGroupAndSubgroupByIdCommand with ownerId and id bound under their two
		/// names, and reports failure with its own error message.
		/// </summary>
		public static CreditorRegistry.ItemGroup LoadByKeys(System.Guid ownerId, System.Guid id)
		{
			try
			{
				global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
				CreditorRegistry.ItemGroup data = new CreditorRegistry.ItemGroup();
				adapter.DataAdapter.SelectCommand = adapter.AllGroupAndSubgroupByIdCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.OwnerParameterName(), global::App.Data4.RecordHelper.ToDbValue(ownerId));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (System.Exception ex)
			{
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.LoadByKeysErrorMessage(), ex);
			}
		}
		
		/// <summary>
		/// Writes Added, Modified and Deleted rows of AssetCategory in that order. With a caller
		/// transaction it neither commits nor rolls back, and leaves both to the caller.
		/// </summary>
		public static void SaveChanges(CreditorRegistry.ItemGroup data, System.Data.IDbTransaction transaction = null)
		{
			// The adapter is created outside the try, so a failure here escapes without the
			// DataAccessException wrapper.
			global::App.Data.ItemQueryAdapter adapter = new global::App.Data.ItemQueryAdapter(ref global::App.Data4.DbConnectionManager.Connection);
			try
			{
				if (object.ReferenceEquals(transaction, null))
				{
					adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
				}
				else
				{
					// The caller's transaction must belong to the shared connection the adapter
					// uses. Otherwise the insert, update and delete commands cannot run under it.
					adapter.Transaction = transaction;
				}
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
				// GetChanges returns null when no row has that state, so each step is skipped when
				// it has nothing to write.
				if (!object.ReferenceEquals(data.AssetCategory.GetChanges(System.Data.DataRowState.Added), null))
				{
					global::App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.AssetCategory.GetChanges(System.Data.DataRowState.Added));
				}
				if (!object.ReferenceEquals(data.AssetCategory.GetChanges(System.Data.DataRowState.Modified), null))
				{
					global::App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.AssetCategory.GetChanges(System.Data.DataRowState.Modified));
				}
				if (!object.ReferenceEquals(data.AssetCategory.GetChanges(System.Data.DataRowState.Deleted), null))
				{
					// Deletes go last, after inserts and updates have been sent.
					global::App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, data.AssetCategory.GetChanges(System.Data.DataRowState.Deleted));
				}
				if (object.ReferenceEquals(transaction, null))
				{
                    adapter.Transaction.Commit();
				}
			}
			catch (System.Exception ex)
			{
				// Only a transaction this method opened is rolled back. A caller's transaction is
				// left open for the caller to handle.
				if (object.ReferenceEquals(transaction, null))
				{
					if (!object.ReferenceEquals(adapter.Transaction, null))
					{
                        adapter.Transaction.Rollback();
					}
				}
				throw new global::DataSync.DataAccessException(App.Resources.StringTable.SaveErrorMessage(), ex);
			}
		}
	}
}
