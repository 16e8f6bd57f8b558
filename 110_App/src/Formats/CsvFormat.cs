/*
 * Defines the plain CSV format, which provides a reader but no writer. Before reading, it fills
 * unset row options with standard CSV defaults.
 */
using System;
using Sources;

namespace Formats
{
	public class CsvFormat : FormatBase
	{
		public CsvFormat()
			: base(FormatKind.Csv, FormatDefaults.GetCsvOption(), FormatDefaults.GetCsvFlag(), FormatDefaults.GetCsvMode())
		{
		}

		public override Writer CreateWriter(Row row, ExportContext context)
		{
			return null;
		}

		public override Reader CreateReader(Row row)
		{
			CsvOptionsHolder holder = (CsvOptionsHolder)row;
			// An all-default options value means nothing was configured. The defaults are written
			// into the row's holder, so later calls on the same row keep them.
			if (holder.Options.Equals(default(CsvOptions)))
			{
				holder.Options.HasHeader = true;
				holder.Options.Quoting = FormatDefaults.GetQuoteDefault();
				holder.Options.QuoteChar = '"';
				holder.Options.Delimiter = ',';
				holder.Options.Trim = false;
			}
			return new CsvReader(row.Source, holder.Options);
		}
	}
}
