using App.Items;
using App.Import2;
using App.Resources;

namespace App.Calendar.Services
{
    /// <summary>
    /// Собщик судов банкротов
    /// </summary>
    public class SpreadsheetExporter : App.Formats2.FileFormat
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public SpreadsheetExporter() :
        base(IDocumentLabel.Caption, StringTable.GetString23524(), StringTable.dNZ(), StringTable.dNz()) { }

        /// <summary>
        /// сбор данных для сущности
        /// </summary>
        /// <param name="document">настройки для передачи данных в фильтры</param>
        /// <param name="catalog">элемент останова с данными</param>
        public override global::App.Processing.ProcessorBase Render(Document2 document, App.Formats2.IRegistryCatalog catalog)
        {
            // The importer is switched off only when the first option check holds and the second
            // does not; the cast throws if the catalog is not an IDocument.
            return new global::App.Items.DelimitedFileImporter((global::App.Adapters2.IDocument)catalog, document.FilePath) { IsEnabled = (!document.Options.vay.a()) || document.Options.vaz.a() };
        }


        /// <summary>
        /// Формирование считывателя данных
        /// </summary>
        /// <param name="document">настройки стыковки</param>
        public override global::PersonalPropertyReports.ISession Render(Document2 document)
        {
            // This format supplies no reader; the catalog importer above handles the file, so
            // callers must handle null here.
            return null;

        }
    }
}
