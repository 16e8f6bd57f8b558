/*
 * Defines the Excel format, which builds an ExcelWriter for export and provides no reader.
 */
using Sources;

namespace Formats
{
	public class ExcelFormat : FormatBase
	{
		public ExcelFormat()
			: base(FormatKind.Excel, FormatDefaults.GetExcelOption(), FormatDefaults.GetExcelFlag(), FormatDefaults.GetExcelMode())
		{
		}

		public override Writer CreateWriter(Row row, ExportContext context)
		{
			// The context is cast through object, so it must be a Handle at runtime. A header is
			// written unless Header is set without Append.
			return new ExcelWriter((Handle)(object)context, row.Source, false)
			{
				WriteHeader = (!row.Settings.Header.IsSet() || row.Settings.Append.IsSet())
			};
		}

		public override Reader CreateReader(Row row)
		{
			return null;
		}
	}
}
