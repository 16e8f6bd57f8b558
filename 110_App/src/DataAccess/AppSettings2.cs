/*
 * Reads and writes string settings stored in the database by key, and reads one of them back as a
 * date. GetSettingValue runs the ScalarQueryAdapter select command with the key as its only
 * parameter, under a static lock, and turns a missing or null result into an empty string.
 * UpsertSetting first runs the update command in its own transaction and runs the insert command
 * in a second transaction only when the update touched no rows. GetOptimizationDate reads its
 * value through GetSettingValue and tries two exact date formats. Every failure is rethrown
 * wrapped in DataAccessException.
 */
using System;
using System.Data;
using System.Globalization;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using App.Data;
using App.Data4;
using App.Resources;
using DataSync;

namespace DataAccess;

[ComVisible(true)]
public class AppSettings2
{
	public const string IsEnterprise = "ISENTERPRISE";

	public const string PathBackup = "PATHBACKUP";

	public const string DateBackup = "DATEBACKUP";

	public const string IdDatabase = "IDDATABASE";

	public const string OptimizationDate = "OPTIMIZATIONDATE";

	/// <summary>
	/// Shared by every call to GetSettingValue, so only one lookup runs at a time; UpsertSetting
	/// never takes this lock.
	/// </summary>
	private static object syncRoot = new object();

	public static string GetSettingValue(string key, IDbConnection connection = null)
	{
		lock (syncRoot)
		{
			try
			{
				IDbConnection activeConnection;
				// A null connection falls back to the shared DbConnectionManager.Connection.
				if (connection == null)
				{
					activeConnection = DbConnectionManager.Connection;
				}
				else
				{
					activeConnection = connection;
				}
				ScalarQueryAdapter adapter = new ScalarQueryAdapter(ref activeConnection);
				// The select command is put on the data adapter first, so the key parameter added
				// next lands on the command that is executed.
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aet(), RecordHelper.ToDbValue(key));
				object obj2 = adapter.DataAdapter.SelectCommand.ExecuteScalar();
				// DBNull (null column) and null (no row) both become string.Empty, so callers
				// cannot tell a missing key from an empty value.
				if (obj2 is DBNull || obj2 == null)
				{
					return string.Empty;
				}
				return Conversions.ToString(obj2);
			}
			catch (Exception ex)
			{
				Exception ex2 = ex;
				throw new DataAccessException(StringTable.aeU(), ex2);
			}
		}
	}

	public static void UpsertSetting(string key, string value)
	{
		IDbTransaction dbTransaction = null;
		bool updated = false;
		try
		{
			ScalarQueryAdapter adapter = new ScalarQueryAdapter(ref DbConnectionManager.Connection);
			DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.aeu(), RecordHelper.ToDbValue(value));
			DbAdapterHelper.AddValueParameter(adapter.UpdateCommand, StringTable.aet(), RecordHelper.ToDbValue(key));
			dbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter.UpdateCommand.Transaction = dbTransaction;
			// Number of rows the update changed; zero means the key does not exist yet.
			int num = adapter.UpdateCommand.ExecuteNonQuery();
			dbTransaction.Commit();
			// Set only after the commit succeeds, so a failed update never falls through to the
			// insert.
			updated = num > 0;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			// If the failure happens before BeginTransaction, dbTransaction is null and no
			// rollback is attempted.
			dbTransaction?.Rollback();
			throw new DataAccessException(StringTable.aeV(), ex2);
		}
		if (updated)
		{
			return;
		}
		// Cleared so that a failure in the insert step does not call Rollback on the already
		// committed update transaction.
		dbTransaction = null;
		try
		{
			ScalarQueryAdapter adapter2 = new ScalarQueryAdapter(ref DbConnectionManager.Connection);
			DbAdapterHelper.AddValueParameter(adapter2.InsertCommand, StringTable.aet(), RecordHelper.ToDbValue(key));
			DbAdapterHelper.AddValueParameter(adapter2.InsertCommand, StringTable.aeu(), RecordHelper.ToDbValue(value));
			dbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter2.InsertCommand.Transaction = dbTransaction;
			adapter2.InsertCommand.ExecuteNonQuery();
			dbTransaction.Commit();
		}
		catch (Exception ex3)
		{
			Exception ex4 = ex3;
			dbTransaction?.Rollback();
			throw new DataAccessException(StringTable.aeV(), ex4);
		}
	}

	public static DateTime? GetOptimizationDate(IDbConnection connection = null)
	{
		if (connection == null)
		{
			connection = DbConnectionManager.Connection;
		}
		try
		{
			// A missing setting comes back empty, skips parsing and ends in the null return below.
			string text = GetSettingValue(StringTable.aev(), connection);
			if (!string.IsNullOrEmpty(text))
			{
				DateTime result = DateTime.MinValue;
				// The two formats are tried in order and the first match wins; text matching
				// neither returns null instead of throwing.
				if (DateTime.TryParseExact(text, StringTable.c(), CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
				{
					return result;
				}
				if (DateTime.TryParseExact(text, StringTable.ci(), CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
				{
					return result;
				}
			}
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aeW(), ex2);
		}
		return null;
	}
}
