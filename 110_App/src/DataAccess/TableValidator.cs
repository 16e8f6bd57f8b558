/*
 * Runs checks on a connection the caller supplies. RecordExists runs one scalar query for a key
 * and turns the result into a bool. IsSchemaValid opens a ReadCommitted transaction and loads the
 * record for the key, a map from name to int array, and a member list through the private loaders
 * in the same transaction. It then commits and returns false if any member's A is neither a name
 * whose array holds the record's A nor the key itself. Each loader wraps its failures in
 * DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using App.Data4;
using App.Resources;
using DataSync;

namespace DataAccess;

[ComVisible(true)]
public class TableValidator
{
	public static bool RecordExists(IDbConnection connection, string key, IDbTransaction transaction = null)
	{
		string query = StringTable.aem();
		try
		{
			using IDbCommand dbCommand = connection.CreateCommand();
			dbCommand.CommandText = query;
			DbAdapterHelper.AddValueParameter(dbCommand, StringTable.aeN(), key);
			if (transaction != null)
			{
				dbCommand.Transaction = transaction;
			}
			object value = dbCommand.ExecuteScalar();
			// A DBNull result gives false; a null result, with no row, also gives false, because
			// Conversions.ToBoolean turns null into false.
			if (!Convert.IsDBNull(value))
			{
				return Conversions.ToBoolean(value);
			}
			return false;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aen(), ex2);
		}
	}

	public static bool IsSchemaValid(IDbConnection connection, string key)
	{
		IDbTransaction dbTransaction = null;
		try
		{
			dbTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
			DataSync.M.ekk record = LoadRecord(key, dbTransaction);
			// When the record's B flag is set, the check ends as valid without loading the map or
			// the members.
			if (record.B)
			{
				dbTransaction.Commit();
				return true;
			}
			Dictionary<string, int[]> dictionary = LoadGroupMap(dbTransaction);
			CreditorRegistry.L members = LoadMembers(dbTransaction);
			IEnumerable<string> enumerable = GetMatchingKeys(record, dictionary);
			// The commit comes before the loop because the loop uses only the data already loaded.
			dbTransaction.Commit();
			foreach (CreditorRegistry.L.esz item in members.A)
			{
				// The comparison is case-sensitive. Example: key "X", record A = 5, map {"G1": [5,
				// 7], "G2": [3]} gives matching names ["G1"]; members "G1" and "X" pass, but a
				// member "G2" makes the result false.
				if (!enumerable.Contains(item.A) && Operators.CompareString(item.A, key, false) != 0)
				{
					return false;
				}
			}
			return true;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			dbTransaction?.Rollback();
			throw new DataAccessException(StringTable.aeO(), ex2);
		}
	}

	private static DataSync.M.ekk LoadRecord(string key, IDbTransaction transaction)
	{
		string query = StringTable.aeo();
		IDbConnection connection = transaction.Connection;
		try
		{
			using IDbCommand dbCommand = connection.CreateCommand();
			dbCommand.CommandText = query;
			dbCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(dbCommand, StringTable.aeN(), key);
			IDbDataAdapter dbDataAdapter = DbAdapterHelper.CreateAdapter(connection);
			// The mapping sends the rows from the source table into the data set's named table
			// instead of a new table.
			dbDataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aeP());
			DataSync.M dataSet = new DataSync.M();
			dbDataAdapter.SelectCommand = dbCommand;
			dbDataAdapter.Fill(dataSet);
			// When several rows come back, only the first is used; with none, null is returned.
			if (dataSet.A.b > 0)
			{
				return dataSet.A[0];
			}
			return null;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aep(), ex2);
		}
	}

	private static Dictionary<string, int[]> LoadGroupMap(IDbTransaction transaction)
	{
		string query = StringTable.aeQ();
		Dictionary<string, int[]> dictionary = new Dictionary<string, int[]>();
		IDbConnection connection = transaction.Connection;
		try
		{
			using (IDbCommand dbCommand = connection.CreateCommand())
			{
				dbCommand.CommandText = query;
				dbCommand.Transaction = transaction;
				using IDataReader dataReader = dbCommand.ExecuteReader();
				while (dataReader.Read())
				{
					// Column 1 must come back as an int array for the cast to succeed. When a name
					// appears more than once, only its first row is kept.
					string @string = dataReader.GetString(0);
					object value = dataReader.GetValue(1);
					if (!dictionary.ContainsKey(@string))
					{
						if (!Convert.IsDBNull(value))
						{
							dictionary.Add(@string, (int[])value);
						}
						else
						{
							// A null array becomes an empty one, so that name never matches in
							// GetMatchingKeys.
							dictionary.Add(@string, new int[0]);
						}
					}
				}
				dataReader.Close();
				return dictionary;
			}
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aeq(), ex2);
		}
	}

	private static CreditorRegistry.L LoadMembers(IDbTransaction transaction)
	{
		string query = StringTable.aeR();
		IDbConnection connection = transaction.Connection;
		try
		{
			using IDbCommand dbCommand = connection.CreateCommand();
			dbCommand.CommandText = query;
			dbCommand.Transaction = transaction;
			// The parameter name and value are both fixed StringTable entries, so this query takes
			// no input from the caller.
			DbAdapterHelper.AddValueParameter(dbCommand, StringTable.aer(), StringTable.aeS());
			CreditorRegistry.L members = new CreditorRegistry.L();
			IDbDataAdapter dbDataAdapter = DbAdapterHelper.CreateAdapter(connection);
			dbDataAdapter.SelectCommand = dbCommand;
			dbDataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aes());
			dbDataAdapter.Fill(members);
			return members;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aeT(), ex2);
		}
	}

	private static IEnumerable<string> GetMatchingKeys(DataSync.M.ekk record, Dictionary<string, int[]> groups)
	{
		// Collects every name whose int array contains the record's A, in the dictionary's
		// enumeration order.
		List<string> list = new List<string>();
		foreach (string key in groups.Keys)
		{
			if (groups[key].Contains(record.A))
			{
				list.Add(key);
			}
		}
		return list;
	}
}
