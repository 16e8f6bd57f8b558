/*
 * Registers the CSV_AO format. It supplies rows as a CSVConnection built from the file name and
 * the settings' CsvProperty, and creates no importer.
 */
using S_AMain = OBVEVO.Common.CS;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import.CSV_AO
{
	public class Specification : FileTypeSpecification
	{
		public Specification() :
			base(
				SourceType.CSV_AO, // SourceType
				"Формат CSV (CSV)", // Name
				"CSV", // Shortname
				"CSV (*.csv)") // Filter
		{ }

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			return null;
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			// The cast assumes the settings are this namespace's Import.Settings, which carry
			// CsvProperty.
			return new GALRIRIX.Economic.Import.CSV_AO.CSVConnection(settings.file_name, ((Import.Settings)settings).CsvProperty);
		}
	}
}
