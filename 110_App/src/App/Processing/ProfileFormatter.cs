using App.Import2;
using App.Resources;

namespace App.Processing
{
    /// <summary>
    /// Класс для работы с файлами деталей формирований
    /// </summary>
    public class ProfileFormatter : App.Formats2.FileFormat
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public ProfileFormatter() :
        base(IDocumentLabel.B, StringTable.EpQ(), StringTable.Epq(), StringTable.EpR()) { }

        /// <summary>
        /// сбор данных для сущности
        /// </summary>
        /// <param name="document">настройки для передачи данных в фильтры</param>
        /// <param name="catalog">элемент останова с данными</param>
        public override ProcessorBase Render(Document2 document, App.Formats2.IRegistryCatalog catalog)
        {
            // This format builds no processor from a catalog; only the reader overload below
            // returns an object, so callers must handle null here.
            return null;
        }


        /// <summary>
        /// Формирование считывателя данных
        /// </summary>
        /// <param name="document">настройки стыковки</param>
        public override PersonalPropertyReports.ISession Render(Document2 document)
        {
            // Reads the file at the document's path through an Excel report source; no catalog is
            // needed.
            return new App.Csv.ExcelReportSource(document.FilePath);

        }
    }
}
