/*
 * A tabular import source: its column names, all rows or the rows from a given index, its name,
 * its row count, and the import note text for each row.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Import
{
	public interface ISource
	{						
		IEnumerable GetColumnNames();
		IEnumerable GetRows();		
		IEnumerable GetExactRows(int FromRow);
		string GetSourceName();

		int Count { get;}
		WordEnding ColumnTitle { get; }

		string PrepareImportNote(DateTime time, SettingsBase settings, int irow);
	}	
}
