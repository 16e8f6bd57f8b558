/*
 * Registers the XML file format for subject import. It creates an ImporterFromXMLFile and supplies
 * no row batch.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import.XML
{
	public class Specification : FileTypeSpecification
	{
		public Specification()
			: base(
				SourceType.XML, // SourceType
				"XML-файл (XML)", // Name
				"XML", // Shortname
				"XML (*.xml)") // Filter
		{ }

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			var importer = new ImporterFromXMLFile((IESHome)home, settings.file_name, false);
			// Noting is off only when OptDoNotNoteImportSource is checked and
			// OptWriteAbsolutePathForFile is unchecked.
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
