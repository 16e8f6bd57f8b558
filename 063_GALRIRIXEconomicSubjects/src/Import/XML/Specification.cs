/*
 * Registers the XML file type, which yields an ImporterFromXMLFile for the file and no source
 * batch.
 */
using System;

using GALRIRIX.Economic.Import;

using SI = GALRIRIX.Economic.Subjects.Import;

namespace GALRIRIX.Economic.Subjects.Import.XML
{
	// Спецификация типа файла с данными
	public class Specification :	FileTypeSpecification
	{
		public Specification() : base	(SourceType.XMLXSD, "XML-файл (XML)", "XML", "XML (*.xml)") 
		{
		}

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			// The home must implement IESHome or the cast throws; WriteImportSourceToNote is false
			// only when do-not-note is checked and absolute-path is not.
			return new ImporterFromXMLFile((IESHome) home, (String) settings.file_name, false)
				{
					// Пометка источника
					WriteImportSourceToNote =
						!settings.options.OptDoNotNoteImportSource.Checked ||
							settings.options.OptWriteAbsolutePathForFile.Checked
				};
		}

		/// <summary>
		/// No source batch for XML; data is read only through the importer from CreateImporter.
		/// </summary>
		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			return null;
		}
	}
}
