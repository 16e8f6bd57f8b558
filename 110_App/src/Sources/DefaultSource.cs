/*
 * Defines the default format, which reads rows through a DataReader and provides no writer.
 */
namespace Sources
{
	public class DefaultSource : FormatBase
	{
		public DefaultSource()
			: base(FormatKind.Default, FormatDefaults.GetFirstOption(), FormatDefaults.GetSecondOption(), FormatDefaults.GetThirdOption())
		{
		}

		public override Writer CreateWriter(Row row, ExportContext context)
		{
			return null;
		}

		public override Reader CreateReader(Row row)
		{
			// Reads the row's source directly, with no format options.
			return new DataReader(row.Source);
		}
	}
}
