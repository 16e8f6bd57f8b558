/*
 * Writes HTML content to a UTF-8 file in the given directory and returns its path. When images are
 * passed, a subclass first saves them into a "<name>_files" folder beside the file and rewrites
 * the content to refer to them. Progress messages are shown before and after each stage.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace GARTARO.Data.CS.Documents.HtmlToDocument.Base
{
    public abstract class BaseHtmlToDocumentWritter
    {
        protected abstract void PrepareImages(ref string content, IDictionary<string, ImageWithSizeInfo> images, string imagesDirectory, string fileName);

        /// <summary>
        /// Запись html в файл
        /// </summary>
        /// <returns>Путь к созданному файлу </returns>
        public virtual string WriteDocument(string content, string directoryPath, string fileName, IDictionary<string, ImageWithSizeInfo> images = null)
        {
            //Обработка и добавление изображений
            if (images != null && images.Count > 0)
            {
                OBVEVO.Common.CS.Progress.ShowMessage("Подготавливаем изображения для шаблона..");
                // Example: a fileName of "act.html" gives an images folder
                // "<directoryPath>\act_files".
                var imagesDirectory = Path.Combine(directoryPath, Path.GetFileNameWithoutExtension(fileName) + "_files");
                // The content is passed by ref so the subclass can rewrite it, and the file is
                // written with that rewritten content.
                PrepareImages(ref content, images, imagesDirectory, fileName);
                OBVEVO.Common.CS.Progress.ShowMessage("..Подготовили изображения для шаблона");
            }
            //Запись в файл
            OBVEVO.Common.CS.Progress.ShowMessage("Формируем HTML файл..");
            Directory.CreateDirectory(directoryPath);
            var path = Path.Combine(directoryPath, fileName);
            // The append flag is false, so an existing file at this path is overwritten rather
            // than extended.
            using (var writer = new StreamWriter(path, false, Encoding.UTF8))
            {
                writer.Write(content);
            }
            OBVEVO.Common.CS.Progress.ShowMessage("..Сформировали HTML файл.");
            return path;
        }
    }
}
