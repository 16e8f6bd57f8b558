/*
 * Registers the OpenOffice CSV format. It opens the file as a CSVConnection, and if the CSV
 * properties were never set it fills in defaults first.
 */
using System;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;

using GALRIRIX.Economic.Import.CSV_AO;

namespace GALRIRIX.Economic.Subjects.Import.OpeOfficeCSV
{
	public class Specification : FileTypeSpecification
	{
		public Specification() :
			base(
				SourceType.OpenOfficeScv, // SourceType
				"Формат OpenOffice CSV (CSV)", // Name
				"CSV", // Shortname
				"CSV (*.csv)") // Filter
		{ }

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			return null;
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			Import.Settings s = (Import.Settings)settings;
			// If CsvProperty still equals its default value, it gets a comma delimiter, a quote as
			// EndString, a Cyrillic Windows encoding, and FloodDelimiter off. Otherwise the user's
			// values are kept.
			if (s.CsvProperty.Equals(default(CSVProperties)))
			{
				s.CsvProperty.WithDelimiter = true;
				s.CsvProperty.Encoding = "1251: Кириллица (Windows)";
				s.CsvProperty.EndString = '\"';
				s.CsvProperty.Delimiter = ',';
				s.CsvProperty.FloodDelimiter = false;
			}

			return new CSVConnection(settings.file_name, s.CsvProperty);
		}
	}
}
