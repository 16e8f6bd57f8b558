/*
 * Defines the text format, which provides a writer only. It reuses the CSV flag and mode with its
 * own text option.
 */
using Sources;

namespace Formats
{
	public class TextFormat : FormatBase
	{
		public TextFormat()
			: base(FormatKind.Text, FormatDefaults.GetTextOption(), FormatDefaults.GetCsvFlag(), FormatDefaults.GetCsvMode())
		{
		}

		public override Writer CreateWriter(Row row, ExportContext context)
		{
			// WriteHeader is true when Header is unset or Append is set. The context must be a
			// Handle at runtime.
			return new TextFileWriter((Handle)(object)context, row.Source)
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
