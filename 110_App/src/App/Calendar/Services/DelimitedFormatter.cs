using App.Items;
using App.Import2;
using App.Resources;

namespace App.Calendar.Services
{
    /// <summary>
    /// Собщик справочника статусов дел о банкротстве
    /// </summary>
    public class DelimitedFormatter : App.Formats2.FileFormat
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public DelimitedFormatter() :
        base(IDocumentLabel.E, StringTable.GetString23523(), StringTable.dNZ(), StringTable.dNz()) { }

        /// <summary>
        /// сбор данных для сущности
        /// </summary>
        /// <param name="document">настройки для передачи данных в фильтры</param>
        /// <param name="catalog">элемент останова с данными</param>
        public override global::App.Processing.ProcessorBase Render(Document2 document, App.Formats2.IRegistryCatalog catalog)
        {
            // This format builds no processor from a catalog; only the reader overload returns an
            // object.
            return null;
        }


        /// <summary>
        /// Формирование считывателя данных
        /// </summary>
        /// <param name="document">настройки стыковки</param>
        public override global::PersonalPropertyReports.ISession Render(Document2 document)
        {
            // Options are passed on without defaults being filled in, unlike the position
            // formatter; the cast throws if the document is not an AppSettings2.
            return new global::App.Csv.PlaceholderReport(document.FilePath, ((global::App.Controls.AppSettings2)document).Metadata);

        }
    }
}
