/*
 * Gathers figures about database connections through three sources. One is late-bound COM objects
 * opened with the OLE DB connection string, another is a stored list from InfoStore, and the third
 * is a parameterised query on the shared connection. GetMachineCounts picks the source from the
 * connection kind and a cached OS check, and GetActiveSessionCount reduces its result to a key
 * count. Most methods swallow exceptions and return 0 or whatever they had gathered so far.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using AmaCore;
using App.Data4;
using App.Resources;
using DebtorProcedures;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Npgsql;

namespace DataAccess
{
	[ComVisible(true)]
	public class SessionTracker
	{
		public SessionTracker() : base()
		{
		}

		/// <summary>
		/// Reads one property value from a late-bound COM object and divides it by 1024 twice. For
		/// example, 3221225472 becomes 3072. Any failure returns 0.0.
		/// </summary>
		public static double ReadTotalGigabytes()
		{
			try
			{
				object comObject = RuntimeHelpers.GetObjectValue(Interaction.CreateObject(StringTable.aLq(), StringTable.ao()));
				NewLateBinding.LateCall(comObject, null, StringTable.aLR(), new object[] { DbConnectionManager.BuildOleDbConnectionString(null, null) }, null, null, null, true);

				double result;
				try
				{
					result = Conversions.ToDouble(Operators.DivideObject(Operators.DivideObject(NewLateBinding.LateGet(NewLateBinding.LateGet(comObject, null, StringTable.aLr(), new object[] { StringTable.aLS() }, null, null, null), null, StringTable.ua(), new object[0], null, null, null), 1024), 1024));
				}
				finally
				{
					// Runs in finally, so this member is invoked on the object even when reading
					// the value fails.
					NewLateBinding.LateCall(comObject, null, StringTable.aLs(), new object[0], null, null, null, true);
					comObject = null;
				}
				return result;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				ProjectData.ClearProjectError();
			}
			return 0.0;
		}

		public static void SendParameters(string first, string second)
		{
			object comObject = RuntimeHelpers.GetObjectValue(Interaction.CreateObject(StringTable.aLT(), StringTable.ao()));
			string firstArg = DbConnectionManager.BuildOleDbProviderString(first, null);
			string secondArg = DbConnectionManager.BuildOleDbProviderString(second, null);
			// Both flags are set so the late-bound call may write ByRef results back into args.
			// The flags are then checked to see which arguments were written.
			bool[] copyBack = new bool[] { true, true };
			object[] args = new object[] { firstArg, secondArg };
			NewLateBinding.LateCall(comObject, null, StringTable.aLt(), args, null, null, copyBack, true);
			if (copyBack[0])
			{
				firstArg = (string)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(args[0]), typeof(string));
			}
			if (copyBack[1])
			{
				secondArg = (string)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(args[1]), typeof(string));
			}
		}

		/// <summary>
		/// Stays null until UseStoredMachineInfo is first read, then holds that result for the life
		/// of the process.
		/// </summary>
		private static bool? storedInfoSupported = null;

		private static bool UseStoredMachineInfo
		{
			get
			{
				if (!storedInfoSupported.HasValue)
				{
					int versionCode = OsInfo.GetWindowsVersionCode();
					// Version codes 7, 9, 10 and 11 give false and any other code gives true. A
					// virtual machine then forces true, so code 10 gives true on a VM and false
					// otherwise.
					storedInfoSupported = new bool?(!(versionCode == 7) && !(versionCode == 9) && !(versionCode == 10) && !(versionCode == 11));
					bool? current = storedInfoSupported;
					bool? flag = OsInfo.IsVirtualMachine() ? new bool?(true) : current;
					storedInfoSupported = flag;
				}
				return storedInfoSupported.Value;
			}
		}

		/// <summary>
		/// Puts 1 under each distinct key built from Code and Name and skips duplicates, unlike
		/// QueryProcessCounts, which increments repeated keys.
		/// </summary>
		private static SortedList GetCountsFromInfoStore()
		{
			SortedList sortedList = new SortedList();
			List<ProcedureOption> list = InfoStore.LoadAllMachineInfo();
			foreach (ProcedureOption item in list)
			{
				string key = string.Format(StringTable.aLU(), item.Code, item.Name);
				if (!sortedList.Contains(key))
				{
					sortedList.Add(key, 1);
				}
			}
			return sortedList;
		}

		public static SortedList GetMachineCounts()
		{
			SortedList counts = new SortedList();
			if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.OleDb)
			{
				if (UseStoredMachineInfo)
				{
					try
					{
						// If reading the stored list fails, the error is cleared and control falls
						// through to the COM recordset query below.
						return GetCountsFromInfoStore();
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						ProjectData.ClearProjectError();
					}
				}
				RecordHelper.GetAssignableUserRoles();
				counts = QueryProcessCounts();
			}
			else
			{
				// Any connection kind other than OleDb takes the database query path.
				counts = GetCountsFromDatabase();
			}
			return counts;
		}

		/// <summary>
		/// Counts recordset rows per value in field 0, then subtracts one from this machine's own
		/// entry. For example, rows A, A and HOST on machine HOST give A=2 and HOST=0. The zero
		/// entry stays in the list, so GetActiveSessionCount still counts it.
		/// </summary>
		public static SortedList QueryProcessCounts()
		{
			SortedList sortedList = new SortedList();
			try
			{
				object connection = RuntimeHelpers.GetObjectValue(Interaction.CreateObject(StringTable.aLq(), StringTable.ao()));
				NewLateBinding.LateCall(connection, null, StringTable.aLR(), new object[] { DbConnectionManager.BuildOleDbConnectionString(null, null) }, null, null, null, true);
				try
				{
					object recordset = RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(connection, null, StringTable.aLu(), new object[] { -1, Missing.Value, StringTable.aLV() }, null, null, null));
					try
					{
						// Loops until the recordset's end flag is true; the call that advances the
						// recordset at the bottom of the loop is what lets the loop finish.
						while (Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateGet(recordset, null, StringTable.aLw(), new object[0], null, null, null))))
						{
							string key;
							// DBNull in field 0 becomes an empty key, so all such rows are counted
							// together under "".
							if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(recordset, null, StringTable.aLv(), new object[] { 0 }, null, null, null))))
							{
								key = string.Empty;
							}
							else
							{
								key = TrimAtNullChar(Conversions.ToString(NewLateBinding.LateGet(NewLateBinding.LateGet(recordset, null, StringTable.aLv(), new object[] { 0 }, null, null, null), null, StringTable.ua(), new object[0], null, null, null)));
							}
							string text;
							if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(recordset, null, StringTable.aLv(), new object[] { 1 }, null, null, null))))
							{
								text = string.Empty;
							}
							else
							{
								text = TrimAtNullChar(Conversions.ToString(NewLateBinding.LateGet(NewLateBinding.LateGet(recordset, null, StringTable.aLv(), new object[] { 1 }, null, null, null), null, StringTable.ua(), new object[0], null, null, null)));
							}
							if (!sortedList.ContainsKey(key))
							{
								sortedList.Add(key, 1);
							}
							else
							{
								sortedList[key] = Operators.AddObject(sortedList[key], 1);
							}
							NewLateBinding.LateCall(recordset, null, StringTable.aLW(), new object[0], null, null, null, true);
						}
						if (sortedList.ContainsKey(Environment.MachineName))
						{
							sortedList[Environment.MachineName] = Operators.SubtractObject(sortedList[Environment.MachineName], 1);
						}
					}
					finally
					{
						NewLateBinding.LateCall(recordset, null, StringTable.aLs(), new object[0], null, null, null, true);
						recordset = null;
					}
				}
				finally
				{
					NewLateBinding.LateCall(connection, null, StringTable.aLs(), new object[0], null, null, null, true);
					connection = null;
					// Forces a collection after both COM references are dropped, so their wrappers
					// can be released right away.
					GC.Collect();
				}
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				ProjectData.ClearProjectError();
			}
			return sortedList;
		}

		/// <summary>
		/// Returns an empty list when the shared connection is null or not open. It also returns
		/// empty when the first row has fewer than three columns. Otherwise it keeps only rows
		/// whose column 1 starts with a fixed prefix. Each such row is keyed by columns 0 and 2,
		/// with column 2 as the value.
		/// </summary>
		public static SortedList GetCountsFromDatabase()
		{
			SortedList sortedList = new SortedList();
			IDbDataAdapter dbDataAdapter = new NpgsqlDataAdapter();
			DataSet dataSet = new DataSet();
			if (DbConnectionManager.Connection != null && DbConnectionManager.Connection.State == ConnectionState.Open)
			{
				using (IDbCommand iDbCommand = DbConnectionManager.Connection.CreateCommand())
				{
					iDbCommand.CommandText = StringTable.aLX();
					IDbDataParameter dbDataParameter = iDbCommand.CreateParameter();
					dbDataParameter.DbType = DbType.String;
					dbDataParameter.ParameterName = StringTable.aLx();
					// The parameter value comes from the SessionKey of the object AppConfig.k()
					// returns.
					dbDataParameter.Value = (object)AppConfig.k().SessionKey;
					iDbCommand.Parameters.Add(dbDataParameter);
					dbDataAdapter.SelectCommand = iDbCommand;
					dbDataAdapter.Fill(dataSet);
					if (dataSet.Tables[0].Rows.Count > 0)
					{
						if (dataSet.Tables[0].Rows[0].ItemArray.Length < 3)
						{
							return sortedList;
						}
						IEnumerator enumerator = dataSet.Tables[0].Rows.GetEnumerator();
						try
						{
							while (enumerator.MoveNext())
							{
								DataRow dataRow = (DataRow)enumerator.Current;
								if (Conversions.ToString(dataRow.ItemArray[1]).StartsWith(StringTable.aLY()))
								{
									// SortedList.Add throws ArgumentException on a repeated key.
									// Called through GetActiveSessionCount, that exception ends as
									// a count of 0.
									sortedList.Add(string.Format(StringTable.aLy(), RuntimeHelpers.GetObjectValue(dataRow.ItemArray[0]), RuntimeHelpers.GetObjectValue(dataRow.ItemArray[2])), RuntimeHelpers.GetObjectValue(dataRow.ItemArray[2]));
								}
							}
						}
						finally
						{
							if (enumerator is IDisposable)
							{
								(enumerator as IDisposable).Dispose();
							}
						}
					}
				}
			}
			return sortedList;
		}

		/// <summary>
		/// Returns the number of keys, not the sum of their counts, and returns 0 if anything
		/// throws.
		/// </summary>
		public static int GetActiveSessionCount()
		{
			try
			{
				return GetMachineCounts().Keys.Count;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				ProjectData.ClearProjectError();
			}
			return 0;
		}

		/// <summary>
		/// Copies characters until the first NUL character, so "ab\0cd" becomes "ab". An empty
		/// string gives last = -1, the loop is skipped and "" is returned.
		/// </summary>
		private static string TrimAtNullChar(string text)
		{
			StringBuilder stringBuilder = new StringBuilder();
			int last = checked(text.Length - 1);
			int index = 0;
			while (index <= last && Strings.Asc(text[index]) != 0)
			{
				stringBuilder.Append(text[index]);
				checked
				{
					index++;
				}
			}
			return stringBuilder.ToString();
		}
	}
}
