/*
 * Holds fixed Guid lists that are built from StringTable values when the type loads, and reads the
 * whole ProjectDataSet through an ItemLookupAdapter. FindGuidByName searches that loaded data for
 * an exact name.
 */
using System;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess;

[ComVisible(true)]
public class RecordQueries
{
	private static ILog Log = LogFactory.A();

	/// <summary>
	/// new Guid(string) throws FormatException for malformed text; in these initializers that would
	/// surface as a TypeInitializationException on first use of the class.
	/// RecordLoader.LoadExcluding uses ExcludedGuids to filter rows out.
	/// </summary>
	public static Guid[] ExcludedGuids = new Guid[] { new Guid(StringTable.ajd()), new Guid(StringTable.ajE()) };

	public static Guid[] SystemGuids = new Guid[] { new Guid(StringTable.aje()) };

	public static Guid[] ReservedGuids = new Guid[] { new Guid(StringTable.ajF()) };

	public static Guid[] LegacyGuids = new Guid[] { new Guid(StringTable.Or()), new Guid(StringTable.ajf()) };

	public static ProjectDataSet LoadAll()
	{
		try
		{
			ItemLookupAdapter adapter = new ItemLookupAdapter(ref DbConnectionManager.Connection);
			ProjectDataSet dataSet = new ProjectDataSet();
			adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajG(), ex);
		}
	}

	public static Guid FindGuidByName(string name)
	{
		foreach (ProjectDataSet.euv row in LoadAll().A.Rows)
		{
			// TextCompare false means a binary, case-sensitive comparison. Every call reloads all
			// rows, and Guid.Empty is returned when no name matches.
			if (Operators.CompareString(row.a, name, TextCompare: false) == 0)
			{
				return row.A;
			}
		}
		return Guid.Empty;
	}
}
