/*
 * Defines the CSV-import format, which provides no writer. Its reader uses the row's stored
 * options as they are.
 */
using Sources;

namespace Formats
{
	public class CsvImportFormat : FormatBase
	{
		public CsvImportFormat()
			: base(FormatKind.CsvImport, FormatDefaults.GetCsvImportOption(), FormatDefaults.GetCsvFlag(), FormatDefaults.GetCsvMode())
		{
		}

		public override Writer CreateWriter(Row row, ExportContext context)
		{
			return null;
		}

		public override Reader CreateReader(Row row)
		{
			// If the row is not a CsvOptionsHolder, the `as` cast yields null and reading Options
			// throws NullReferenceException.
			return new CsvReader(row.Source, (row as CsvOptionsHolder).Options);
		}
	}
}
