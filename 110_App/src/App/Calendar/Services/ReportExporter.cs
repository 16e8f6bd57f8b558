using App.Import2;
using App.Resources;

namespace App.Calendar.Services
{
    /// <summary>
    /// собщик сведений СНИЛС
    /// </summary>
    public class ReportExporter : App.Formats2.FileFormat
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public ReportExporter() :
        base(IDocumentLabel.Subtitle, StringTable.dnA(), StringTable.dna(), StringTable.dnB()) { }

        /// <summary>
        /// сбор данных для сущности
        /// </summary>
        /// <param name="document">настройки для передачи данных в фильтры</param>
        /// <param name="catalog">элемент останова с данными</param>
        public override global::App.Processing.ProcessorBase Render(Document2 document, App.Formats2.IRegistryCatalog catalog)
        {
            // The importer is switched off only when the first option check holds and the second
            // does not; the false argument is passed to the importer as given.
            return new global::AddressSheets.XmlFileImporter((global::App.Adapters2.IDocument)catalog, document.FilePath, false) { IsEnabled = (!document.Options.vay.a()) || document.Options.vaz.a() };
        }


        /// <summary>
        /// Формирование считывателя данных
        /// </summary>
        /// <param name="document">настройки стыковки</param>
        public override global::PersonalPropertyReports.ISession Render(Document2 document)
        {
            // This format supplies no reader; all work goes through the catalog importer above, so
            // callers must handle null here.
            return null;

        }
    }
}
