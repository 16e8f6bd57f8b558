/*
 * Registers the OpenOffice CSV format, read only through a CSVConnection source batch; settings
 * still at CSV defaults are first switched to a comma-delimited, quote-terminated, code page 1251
 * setup.
 */
using System;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;

using SI = GALRIRIX.Economic.Subjects.Import;

namespace GALRIRIX.Economic.Subjects.Import.OpeOfficeCSV
{
	// спецификация формата файла OpenOffice.org CSV 
	public class Specification : FileTypeSpecification
	{
		#region Implementation

		public Specification() : base(SourceType.OOoCSV, "Формат OpenOffice CSV (CSV)", "CSV", "CSV (*.csv)")
		{
		}

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			// No importer; this format is read only through its source batch.
			return null;
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			// settings must be a Settings instance or the cast throws.
			Settings s = (Settings) settings;

			// The OpenOffice defaults apply only when CsvProperty equals a freshly constructed
			// CSVProperties, so values the user changed are kept; the changes are written into the
			// settings object itself.
			if (s.CsvProperty.Equals(new CSVProperties()))
			{
				s.CsvProperty.WithDelimiter = true;
				s.CsvProperty.Encoding = "1251: Кириллица (Windows)";
				s.CsvProperty.EndString = '"';
				s.CsvProperty.Delimiter = ',';
				s.CsvProperty.FloodDelimiter = false;
			}
			return new GALRIRIX.Economic.Import.CSV_AO.CSVConnection(settings.file_name, s.CsvProperty);
		}

		#endregion
	} // Specification
}
