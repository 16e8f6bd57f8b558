/*
 * Registers the old CSV format as a file type that builds an ImporterFromCSV directly and offers
 * no source batch.
 */
using System;

using GALRIRIX.Economic.Import;

using SI = GALRIRIX.Economic.Subjects.Import;

namespace GALRIRIX.Economic.Subjects.Import.CSV
{
	// Спецификация типа файла с данными
	public class Specification :	FileTypeSpecification
	{
		public Specification() : base	(SourceType.CSV_OLD, "Старый формат CSV-файл (CSV)", "CSV", "CSV (*.csv)") 
		{
		}

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			// The home must implement IESHome or this cast throws; WriteImportSourceToNote is
			// false only when do-not-note is checked and absolute-path is not, since absolute-path
			// turns noting back on.
			return new ImporterFromCSV((IESHome) home, (String) settings.file_name)
				{
					// Пометка источника
					WriteImportSourceToNote =
						!settings.options.OptDoNotNoteImportSource.Checked ||
							settings.options.OptWriteAbsolutePathForFile.Checked
				};
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			// No source batch for this format; its data is read only through the importer made by
			// CreateImporter.
			return null;
		}
	}
}
