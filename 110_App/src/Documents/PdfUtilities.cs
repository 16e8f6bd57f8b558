using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Data.SqlClient;
using System.IO;
using static App.Resources.StringTable;

namespace Documents
{
    class PdfUtilities
    {
        /// <summary>
        /// Перезаписывает PDF файл, накладывая изображение под содержимое каждой страницы (штамп)
        /// </summary>
        /// <param name="pdfPath">Путь к pdf для записи</param>
        /// <param name="stampPath">Путь к изображению для наложения на pdfPath</param>
        public static string StampImageOnPdf(string pdfPath, string stampPath)
        { 
            // Создаем временный путь для записи
            string tempPath = pdfPath.Replace(PdfSourceMarker(), PdfTempMarker());
            // Читаем исходный PDF
            iTextSharp.text.pdf.PdfReader reader1 = new iTextSharp.text.pdf.PdfReader(pdfPath);
            // Создаем объект для вывода с временным путем
            iTextSharp.text.pdf.PdfStamper stamper = new iTextSharp.text.pdf.PdfStamper(reader1, new FileStream(tempPath, FileMode.Create));

            // Создаем графическое изображение для вывода под исходным содержимым
            iTextSharp.text.Image img = iTextSharp.text.Image.GetInstance(stampPath);
            // Placing the image at the page origin (bottom-left) with its own size; it is not
            // scaled to the page, so a stamp smaller than the page leaves the rest uncovered.
            img.SetAbsolutePosition(0, 0);
            // Заходим в каждую отдельную страницу
            for (int i = 1; i <= reader1.NumberOfPages; ++i)
            {
                // Under-content is drawn beneath the existing page content, so the original text
                // and graphics stay on top of the stamp.
                PdfContentByte cb = stamper.GetUnderContent(i);
                // Вставляем графику
                cb.AddImage(img);
                // Вставляем пустой текстовый блок
                cb.BeginText();
                // An empty text block is written after the image on every page; removing it
                // changes the content stream written for each page.
                cb.EndText();
            }
            // Flattening turns any form fields into static page content, so the stamped file has
            // no editable fields left.
            stamper.FormFlattening = true;
            // The stamper must be closed before the reader and before the file move, since closing
            // it flushes the output and releases the temp file stream.
            stamper.Close();
            reader1.Close();
            // The source is deleted and replaced by the temp file; if tempPath equals pdfPath
            // because the marker is absent, the output stream would clash with the open source
            // file.
            File.Delete(pdfPath);
            File.Move(tempPath, pdfPath);
            return pdfPath;
        }
        /// <summary>
        /// Метод для шифрования PDF
        /// </summary>
        /// <param name="path">Путь к PDF для шифрования</param>
        public static string EncryptPdf(string path)
        {
            //вычисляем имя файла
            string fileName = Path.GetFileName(path);
            //вычисляем временный каталог
            string dirTemp = Path.Combine(Path.Combine(Environment.GetEnvironmentVariable(TempRootVariable()), TempFolderName()), PdfWorkFolderName());
            // Directory.CreateDirectory already succeeds when the folder exists; the check only
            // skips the call.
            if (!Directory.Exists(dirTemp))
            {
                Directory.CreateDirectory(dirTemp);
            }
            //указываем новый путь к будущему изменяемому файлу
            string newdir = Path.Combine(dirTemp, fileName);

            using (Stream input = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                using (Stream output = new FileStream(newdir, FileMode.Create, FileAccess.Write, FileShare.None))
                {
                    // The reader wraps the read stream; passing null as the user password leaves
                    // no password for opening, while the owner password and permission value 512
                    // restrict what can be done with the file.
                    PdfEncryptor.Encrypt(new iTextSharp.text.pdf.PdfReader(input), output, true, null, PdfOwnerPassword(), 512);
                    output.Close();
                }
                input.Close();
            }
            //удаляем исходный файл и переносим зашифрованный по новому пути
            File.Delete(path);
            // The returned path comes from replacing a marker in the temp path, so the encrypted
            // file lands where that replacement points, not necessarily at the original path.
            string path1 = newdir.Replace(PdfWorkFolderMarker(), PdfSourceMarker());
            File.Move(newdir, path1);

            return path1;
        }
        /// <summary>
        /// Метод для отображения PDF
        /// </summary>
        /// <param name="path">Путь к PDF для отображения</param>
        public static void OpenFile(string path)
        {
            // Opens the file with the shell's default handler for its extension; no handle is kept
            // and the method does not wait.
            System.Diagnostics.Process.Start(path);

        }

    }
}
