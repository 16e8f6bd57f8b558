/*
 * Loads connection records into a new ConnectionDataSet through a LookupAdapter on a connection
 * the caller supplies. Both loaders start from the adapter's lookupCommand and append SQL
 * fragments to its text, binding one parameter for each fragment they add, so the text and the
 * parameters must stay in step. Any failure is wrapped in a DataAccessException that keeps the
 * original exception as its inner exception.
 */
using System;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;

namespace DataSync
{
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public class ConnectionRecordLoader
{
		public static ConnectionDataSet LoadByConnection(global::System.Data.IDbConnection connection, global::System.Boolean includeAll)
		{
			try
			{
				LookupAdapter adapter = new LookupAdapter(connection);
				// Clears the mappings set up by the adapter's constructor and adds one
				// source-to-dataset table mapping, so Fill writes the rows into that named table
				// of the ConnectionDataSet.
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.apl());
				adapter.DataAdapter.SelectCommand = adapter.lookupCommand;
				// The filter fragment and its parameter are added only when includeAll is false,
				// so the bound value is always false; with true, the lookup runs unfiltered.
				if (!includeAll)
				{
					global::System.Data.IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
					global::System.Data.IDbCommand dbCommand = selectCommand;
					selectCommand.CommandText = dbCommand.CommandText + StringTable.apM();
					DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aib(), RecordHelper.ToDbValue(includeAll));
				}
				ConnectionDataSet records = new ConnectionDataSet();
				adapter.DataAdapter.Fill(records);
				return records;
			}
			catch (global::System.Exception arg)
			{
				// Records the exception in the Visual Basic runtime's error state, then wraps it
				// and rethrows.
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apm(), ex);
			}
		}

		public static ConnectionDataSet LoadByConnectionAndId(global::System.Data.IDbConnection connection, global::System.Boolean includeAll, global::System.Guid id)
		{
			try
			{
				LookupAdapter adapter = new LookupAdapter(connection);
				adapter.DataAdapter.SelectCommand = adapter.lookupCommand;
				// Builds the SQL suffix first and appends it to the command text once. The id
				// filter is always added, and the includeAll filter only when includeAll is false.
				// Unlike LoadByConnection, this method keeps the table mappings the adapter was
				// constructed with.
				global::System.Text.StringBuilder stringBuilder = new global::System.Text.StringBuilder();
				stringBuilder.Append(StringTable.apN());
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(id));
				if (!includeAll)
				{
					stringBuilder.Append(StringTable.apn());
					DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aib(), RecordHelper.ToDbValue(includeAll));
				}

				global::System.Data.IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
				global::System.Data.IDbCommand dbCommand = selectCommand;
				selectCommand.CommandText = dbCommand.CommandText + stringBuilder.ToString();
				ConnectionDataSet records = new ConnectionDataSet();
				adapter.DataAdapter.Fill(records);
				return records;
			}
			catch (global::System.Exception arg)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(arg);
				global::System.Exception ex = arg;
				throw new DataAccessException(StringTable.apm(), ex);
			}
		}
	}
}
