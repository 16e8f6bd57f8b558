using System;
using App.Items;
using App.Import2;
using App.Resources;

namespace App.Calendar.Services
{
    /// <summary>
    /// Собщик справочника позиций
    /// </summary>
    public class CsvFormatter : App.Formats2.FileFormat
    {
        /// <summary>
        /// Конструктор по умолчанию
        /// </summary>
        public CsvFormatter() :
        base(IDocumentLabel.D, StringTable.GetString23522(), StringTable.dNZ(), StringTable.dNz()) { }

        /// <summary>
        /// сбор данных для сущности
        /// </summary>
        /// <param name="document">настройки для передачи данных в фильтры</param>
        /// <param name="catalog">элемент останова с данными</param>
        public override global::App.Processing.ProcessorBase Render(Document2 document, App.Formats2.IRegistryCatalog catalog)
        {
            // This format builds no processor from a catalog, so callers must handle null here.
            return null;
        }


        /// <summary>
        /// Формирование считывателя данных
        /// </summary>
        /// <param name="document">настройки стыковки</param>
        public override global::PersonalPropertyReports.ISession Render(Document2 document)
        {
            // The cast throws InvalidCastException if the document is not an AppSettings2.
            global::App.Controls.AppSettings2 settings = (global::App.Controls.AppSettings2)document;
            // Defaults are applied only when the reader options still equal their default value;
            // options set by the user are left as they are.
            if (settings.Metadata.Equals(default(ReaderOptions)))
            {
                // Fields are read with trimming turned on.
                settings.Metadata.Trimmed = true;

                // The encoding name comes from the string table, not from a literal.
                settings.Metadata.EncodingName = StringTable.BTZ();
                // Fields may be wrapped in double quotes; a comma inside quotes does not split the
                // field.
                settings.Metadata.Quote = '"';
                settings.Metadata.Delimiter = ',';
                // Consecutive commas are not merged, so each one marks an empty field and column
                // positions stay fixed.
                settings.Metadata.CollapseDelimiters = false;
            }
            // The reader receives the options as they are after any defaults above were applied.
            return new global::App.Csv.PlaceholderReport(document.FilePath, settings.Metadata);

        }
    }
}
