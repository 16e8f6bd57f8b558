/*
 * Registers the old CSV format for subject import. It builds an ImporterFromCSV over the chosen
 * file and supplies no row batch.
 */
using S_AMain = OBVEVO.Common.CS;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import.CSV
{	
	public class Specification : FileTypeSpecification
	{
		public Specification() : base(
			    SourceType.CSV, // SourceType
			    "Старый формат CSV-файл (CSV)", // Name
			    "CSV", // Shortname
			    "CSV (*.csv)") // Filter
		{ }

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			ImporterFromCSV importer = new ImporterFromCSV((IESHome)home, settings.file_name);
			// False only when OptDoNotNoteImportSource is checked and OptWriteAbsolutePathForFile
			// is not; a checked absolute-path option keeps noting on.
			importer.WriteImportSourceToNote =
				(settings.options.OptDoNotNoteImportSource.Checked == false ||
					 settings.options.OptWriteAbsolutePathForFile.Checked == true);

			return importer;
		}

		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			return null;
		}
	}
}
