/*
 * Stores generated documents as files under a fixed subfolder of the configured data root, and
 * builds their names and text. SaveReport makes a name with BuildFileName; WriteDocument then
 * resolves the target through GetDocumentFolder, which chains to GetBaseFolder. Each level creates
 * any missing directory on the way. OpenFolder shows the same resolved folder in Explorer.
 */
namespace Api
{
    using AmaCore;
    using App.Resources;
    using log4net;
    using System;
    using System.IO;
    using System.Text;

    public class ReportStorage
    {
        #region Поля

        private static ILog logGetData = LogManager.GetLogger(typeof(ReportStorage));

        #endregion

        #region Методы

        /// <summary>
        ///  Возвращает (и при необходимости создает) базовую папку пакетов.
        /// </summary>
        public static string GetBaseFolder()
        {
            // Path.Combine throws if DataRootFolder is null, so the data root must be set before
            // any method here runs.
            var folder = Path.Combine(AppConfig.Instance().DataRootFolder, "Пакетыизвитринданных");
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
            return folder;
        }

        /// <summary>
        ///  Записывает документ в файл.
        /// </summary>
        public static bool WriteDocument(string content, string fileName, string folderName, int folderKind, string accessKey, string accessValue)
        {
            // Any failure while creating folders, opening the file or writing it lands in the
            // catch below and yields false instead of an exception.
            try
            {
                string filePath = Path.Combine(GetDocumentFolder(folderKind, folderName), fileName);
                // FileMode.Create replaces an existing file of the same name, so saving the same
                // name twice keeps only the last content.
                using (FileStream stream = new FileStream(filePath, FileMode.Create))
                {
                    using (StreamWriter writer = new StreamWriter(stream))
                    {
                        logGetData.InfoFormat("Создаем xml файл \"{0}\"", filePath);
                        BuildDocumentText(content, accessValue, accessKey);
                        // записываем данные в файл
                        writer.Write(BuildDocumentText(content, accessValue, accessKey));
                    }
                }
            }
            catch (Exception ex)
            {
                logGetData.Error(ex.ToString());
                return false;
            }
            return true;
        }

        /// <summary>
        ///  Формирует имя файла и записывает документ.
        /// </summary>
        public static string SaveReport(string name, int folderKind, string category, string content, string folderName, string accessKey, string accessValue, string suffix)
        {
            string fileName = BuildFileName(name, category, suffix);
            logGetData.InfoFormat("Создан Id запроса: \"{0}\"", fileName);
            // The name is returned whatever WriteDocument reports; a failed write shows only in
            // the log.
            WriteDocument(content, fileName, folderName, folderKind, accessKey, accessValue);
            return fileName;
        }

        /// <summary>
        ///  Формирует имя файла из очищенных частей.
        /// </summary>
        public static string BuildFileName(string name, string category, string suffix)
        {
            // The parts go into the string-table format in the order category, name, suffix. Each
            // part is sanitized and then trimmed; spaces are already underscores by then, so only
            // other whitespace can be trimmed.
            return string.Format(StringTable.s(), SanitizeFileName(category, '_').Trim(), SanitizeFileName(name, '_').Trim(), SanitizeFileName(suffix, '_').Trim());
        }

        /// <summary>
        ///  Заменяет недопустимые символы имени файла.
        /// </summary>
        public static string SanitizeFileName(string value, char replacement)
        {
            StringBuilder result = new StringBuilder();
            // These eight characters, the space among them, are replaced; every other character is
            // kept as it is.
            char[] invalidChars = new char[] { '*', '?', '"', '<', '>', '|', ' ', ':' };
            // A null value throws here when enumerated. Example: "a b:c?" with '_' becomes
            // "a_b_c_".
            foreach (char ch in value)
            {
                if (Array.Exists(invalidChars, c => c.CompareTo(ch) == 0))
                {
                    result.Append(replacement);
                }
                else
                {
                    result.Append(ch);
                }
            }
            return result.ToString();
        }

        /// <summary>
        /// This method takes the value before the key, while BuildAccessUrl takes the key first;
        /// the names match at each call.
        /// </summary>
        private static string BuildDocumentText(string content, string accessValue, string accessKey)
        {
            return StringTable.T() + ApiRoutes.BuildAccessUrl(accessKey, accessValue) + StringTable.t() + content + StringTable.U();
        }

        /// <summary>
        /// Wraps the value between an opening string-table piece and the same closing piece U that
        /// ends the document text.
        /// </summary>
        public static string GetPackageFolder(string value)
        {
            return StringTable.u() + value + StringTable.U();
        }

        public static void OpenFolder(string folderName, int folderKind)
        {
            // Passes the folder path, in quotes, to explorer.exe.
            System.Diagnostics.Process.Start("explorer.exe", string.Format("\"{0}\"", GetDocumentFolder(folderKind, folderName)));
        }

        /// <summary>
        ///  Возвращает (и при необходимости создает) папку для запросов и ответов.
        /// </summary>
        public static string GetDocumentFolder(int folderKind, string folderName)
        {
            // создаем папку куда будем записывать Запросы и Документы
            string folder = Path.Combine(GetBaseFolder(), folderName);
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
            string path = string.Empty;
            // Kinds 1, 2 and 3 pick a subfolder. Any other number leaves path empty, and
            // Path.Combine with an empty second part returns folder itself, so files land directly
            // in the named folder.
            switch (folderKind)
            {
                case 1:
                    path = "Запросы ответы";
                    break;
                case 2:
                    path = "Запросы";
                    break;
                case 3:
                    path = "Ответы";
                    break;
            }
            // получаем путь к созданной папке
            string result = Path.Combine(folder, path);
            // создаем папку, если еще не создана
            if (!Directory.Exists(result))
            {
                Directory.CreateDirectory(result);
            }
            return result;
        }

        #endregion
    }
}
