/*
 * Registers the CSV format as one read through a CSVConnection source batch, built from the file
 * name and the settings' CsvProperty, with no direct importer.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;


namespace GALRIRIX.Economic.Subjects.Import.CSV_AO
{
	// спецификация формата файла CSV 
	public class Specification : FileTypeSpecification
	{
		#region Implementation

		public Specification() : base(SourceType.CSV, "Формат CSV (CSV)", "CSV", "CSV (*.csv)")
		{
		}

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			// No importer for this format; its rows reach the wizard through the source batch
			// only.
			return null;
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{// создадим подключение с соответствующими настройками
			// settings must be a Settings instance carrying CsvProperty, or the cast throws.
			return new GALRIRIX.Economic.Import.CSV_AO.CSVConnection(settings.file_name, ((Settings)settings).CsvProperty); 
		}

		#endregion
	} // Specification
}
