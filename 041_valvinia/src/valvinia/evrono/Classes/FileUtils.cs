/*
 * Copies one file through a temporary file with a SHA-256 comparison, and writes the parts of an
 * EVRONO package model into a folder as separate files. SafeCopyFile and SaveFilesFromModel are
 * independent, and both normalise their paths through Utils.NormalizePath first.
 * SaveFilesFromModel sends every attachment name through GetPathInsideDirectory, so an attachment
 * is written only inside the output folder. It strips the same data-URI prefix that PDF.TextPDF
 * adds. Its text and signature file names are the ones SignData.TextSign uses.
 */
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using System;
using System.IO;

namespace valvinia.evrono.Classes
{
    class FileUtils
    {
        /// <summary>
        /// Копирует файл с сохранением контроля целостности
        /// </summary>
        /// <param name="sourcePath">Полный путь к исходному файлу</param>
        /// <param name="destinationPath">Полный путь для сохранения копии файла</param>
        /// <param name="overwrite">Перезаписать файл?</param>
        /// <returns>True - копирование выполнено успешно, False - ошибка</returns>
        /// <exception cref="ArgumentException">Указаны некорректные пути</exception>
        /// <exception cref="UnauthorizedAccessException">Нет доступа к файлам</exception>
        /// <exception cref="IOException">Ошибка ввода-вывода</exception>
        /// <exception cref="System.Security.SecurityException">Недостаточно прав</exception>
        /// <exception cref="InvalidOperationException">Хеш-суммы не совпадают после копирования</exception>
        public static bool SafeCopyFile(string sourcePath, string destinationPath, bool overwrite = false)
        {
            // Нормализуем пути
            sourcePath = Utils.NormalizePath(sourcePath);
            destinationPath = Utils.NormalizePath(destinationPath);

            // Проверка существования исходного файла
            if (!File.Exists(sourcePath))
                throw new FileNotFoundException($"Исходный файл '{sourcePath}' не существует.");

            // Создаем директорию назначения, если её нет
            string destDir = Path.GetDirectoryName(destinationPath);
            // Missing parent folders are created before the target-exists check, so a call that
            // then fails on an existing target still leaves the folder behind.
            if (!string.IsNullOrEmpty(destDir) && !Directory.Exists(destDir))
                Directory.CreateDirectory(destDir);

            // Проверка существования целевого файла
            if (File.Exists(destinationPath) && !overwrite)
                throw new IOException($"Целевой файл '{destinationPath}' уже существует, и перезапись не разрешена.");

            // Вычисляем хеш исходного файла
            string sourceHash = Utils.GetSHA256(sourcePath);

            // Временный файл для безопасного копирования
            string tmpDestination =
                System.IO.Path.Combine(destDir, Guid.NewGuid().ToString() + ".tmp");

            // The temporary name is a fresh GUID in the destination folder, so the final File.Move
            // is a rename within one folder and the target name never holds a half-written copy.
            // The source hash is taken before this block, so a source changed during the copy
            // shows up as a mismatch.
            try
            {
                // Копируем файл
                using (FileStream sourceStream = new FileStream(sourcePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                using (FileStream destinationStream = new FileStream(tmpDestination, FileMode.Create, FileAccess.Write))
                {
                    // Copies in 8192-byte chunks. The last Read may return fewer bytes, so only
                    // bytesRead bytes are written. Both streams are closed before the copy is
                    // hashed.
                    byte[] buffer = new byte[8192];
                    int bytesRead;
                    while ((bytesRead = sourceStream.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        destinationStream.Write(buffer, 0, bytesRead);
                    }
                }

                // Проверяем хеши файлов
                string destinationHash = Utils.GetSHA256(tmpDestination);
                // On a mismatch the temporary file is removed here, and the exception then passes
                // through the outer catch, which finds nothing left to delete.
                if (sourceHash != destinationHash)
                {
                    try { File.Delete(tmpDestination); } catch { }
                    throw new InvalidOperationException("Хеш скопированного файла не соответствует исходному.");
                }

                // Перемещаем временный файл на целевое место
                if (File.Exists(destinationPath))
                    File.Delete(destinationPath); // только если overwrite = true

                // The delete above runs only with overwrite true, since an existing target with
                // overwrite false is rejected before copying. The method only returns true; every
                // failure ends in an exception.
                File.Move(tmpDestination, destinationPath);
                return true;
            }
            catch (Exception ex)
            {
                // Чистим временный файл при любой ошибке
                try
                {
                    // Any exception, including the hash mismatch, removes the temporary file.
                    // Cleanup errors are ignored so that the bare throw rethrows the original
                    // exception unchanged.
                    if (File.Exists(tmpDestination))
                        File.Delete(tmpDestination);
                }
                catch { }
                throw;
            }
        }

        /// <summary>
        /// Each model field is written only when non-empty, to a fixed file name in
        /// outputDirectory, and replaces any file already there. A null model or a blank directory
        /// is rejected before anything is created.
        /// </summary>
        public static void SaveFilesFromModel(EVRONOPackage model, string outputDirectory)
        {
            if (model == null)
                throw new ArgumentNullException(nameof(model));

            if (string.IsNullOrWhiteSpace(outputDirectory))
                throw new ArgumentException("Путь к директории не может быть пустым", nameof(outputDirectory));

            // Нормализуем путь
            outputDirectory = Utils.NormalizePath(outputDirectory);

            // Создаем директорию, если её нет
            try
            {
                Directory.CreateDirectory(outputDirectory);
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException($"Не удалось создать директорию {outputDirectory}", ex);
            }

            // Сохраняем PDF
            try
            {
                // The data-URI prefix is stripped before base64 decoding, and a value without it
                // is decoded as is. Invalid base64 raises FormatException, which the outer handler
                // catches.
                if (!string.IsNullOrEmpty(model.Пояснительное_письмо_pdf))
                {
                    string pdfPath = Path.Combine(outputDirectory, "Пояснительное_письмо.pdf");
                    byte[] pdfBytes = Convert.FromBase64String(
                        model.Пояснительное_письмо_pdf.Replace("data:application/pdf;base64,", ""));
                    File.WriteAllBytes(pdfPath, pdfBytes);
                }

                // Сохраняем XML
                if (!string.IsNullOrEmpty(model.xml_для_albemexа))
                {
                    // Text is written as UTF-8 without BOM, the same encoding File.WriteAllText
                    // uses by default in SignData.TextSign.
                    File.WriteAllText(
                        Path.Combine(outputDirectory, "message-for-skb.xml"),
                        model.xml_для_albemexа,
                        new System.Text.UTF8Encoding(false)); // без BOM
                }

                // Сохраняем текст и подпись
                if (!string.IsNullOrEmpty(model.Пояснительное_письмо))
                {
                    File.WriteAllText(
                        Path.Combine(outputDirectory, "Пояснительное_письмо.txt"),
                        model.Пояснительное_письмо,
                        new System.Text.UTF8Encoding(false));
                }

                if (!string.IsNullOrEmpty(model.подпись_к_сопроводительной_записке))
                {
                    File.WriteAllText(
                        Path.Combine(outputDirectory, "Пояснительное_письмо.txt.sig"),
                        model.подпись_к_сопроводительной_записке,
                        new System.Text.UTF8Encoding(false));
                }

                // Сохраняем XML сопроводительной записки
                if (model.coverletter_xml != null && !string.IsNullOrEmpty(model.coverletter_xml.text))
                {
                    File.WriteAllText(
                        Path.Combine(outputDirectory, "Пояснительное_письмо.xml"),
                        model.coverletter_xml.text,
                        new System.Text.UTF8Encoding(false));
                }

                // Сохраняем вложения
                if (model.приложения != null)
                {
                    foreach (var attachment in model.приложения)
                    {
                        if (!string.IsNullOrEmpty(attachment.content))
                        {
                            // A null filename falls back to "file.dat", and attachments with the
                            // same name replace each other in turn. GetPathInsideDirectory runs
                            // outside the inner try, so a rejected name goes to the outer catch
                            // and stops the remaining attachments.
                            string fileName = attachment.filename ?? "file.dat";
                            string filePath = GetPathInsideDirectory(outputDirectory, fileName);

                            try
                            {
                                // Any failure here, not only invalid base64, falls back to writing
                                // the content as UTF-8 text at the same path.
                                byte[] contentBytes = Convert.FromBase64String(attachment.content);
                                File.WriteAllBytes(filePath, contentBytes);
                            }
                            catch
                            {
                                // Если не base64 - сохраняем как текст
                                File.WriteAllText(filePath, attachment.content,
                                    new System.Text.UTF8Encoding(false));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Every error from the block, PDF step included, is rethrown as a plain Exception
                // that carries only the message text.
                throw new Exception($"Ошибка сохранения вложений: {ex.Message}");
            }
        }

        /// <summary>
        /// A separator is appended so that a root of C:\out does not accept C:\out2\x. Example:
        /// root C:\out\ with name ..\x.txt resolves to C:\x.txt, which lacks the prefix and throws.
        /// A rooted name replaces the root in Path.Combine and is caught the same way. The prefix
        /// comparison ignores case.
        /// </summary>
        private static string GetPathInsideDirectory(string baseDirectory, string fileName)
        {
            string root = Path.GetFullPath(baseDirectory);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
                root += Path.DirectorySeparatorChar;

            string fullPath = Path.GetFullPath(Path.Combine(root, fileName));
            if (!fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase))
                throw new IOException($"Имя вложения '{fileName}' указывает за пределы каталога '{baseDirectory}'.");

            return fullPath;
        }




    }

}
