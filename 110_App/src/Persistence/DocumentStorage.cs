using System;
using System.Data;
using System.IO;
using System.Text;
using AmaCore;
using App.Resources;

namespace Persistence {
    /// <summary>
    /// Класс, формирующий пути к папкам файлового архива
    /// </summary>
    public class DocumentStorage {
        /// <summary>
        /// Константа, описывающая максимально доступную длину имени папки
        /// </summary>
        private const int MaxFolderNameLength = 247;

        /// <summary>
        /// Константа, описывающая максимально доступную длину сокращенного имени
        /// </summary>
        private const int MaxShortNameLength = 100;

        /// <summary>
        /// Константа, описывающая минимальную длину доступного для использования пути
        /// </summary>
        private const int MinPathLength = 3;

        /// <summary>
        /// Закрытое константное поле, описывающее основную папку файлового архива
        /// </summary>
        private const string ArchiveFolderName = "Архив";

        /// <summary>
        /// Закрытое поле, подключение к БД
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Закрытое поле, расширение для работы с БД
        /// </summary>
        private DocumentRepository repository;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="dbConnection">Подключение к БД</param>
        public DocumentStorage(IDbConnection dbConnection) {
            // One repository shares this connection, so every lookup runs on the caller's
            // connection and transaction.
            connection = dbConnection;
            repository = new DocumentRepository(connection);
        }

        /// <summary>
        /// Возвращает название папки
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Название папки</returns>
        public string GetFolderName(Guid id, IDbTransaction transaction = null) {
            // A non-empty title is sanitized, like the label fallback below and like GetFileName.
            string name = repository.GetTitleByRecord(id, transaction);
            if (!string.IsNullOrEmpty(name)) {
                return SanitizeFileName(name);
            }
            name = repository.GetPersonLabelByRecord(id, transaction);
            // GetPersonLabelByRecord never returns null, so Trim inside SanitizeFileName is safe
            // here.
            return SanitizeFileName(name);
        }

        /// <summary>
        /// Возвращает имя папки файла
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Имя папки</returns>
        public string GetFileName(Guid id, IDbTransaction transaction = null) {
            // Here both the title and the label are sanitized.
            string name = repository.GetTitle(id, transaction);
            if (!string.IsNullOrEmpty(name)) {
                return SanitizeFileName(name);
            }
            name = repository.GetPersonLabel(id, transaction);
            return SanitizeFileName(name);
        }

        /// <summary>
        /// Определяет имя папки по краткой ссылке на документ
        /// </summary>
        /// <param name="reference">Ссылка на документ</param>
        /// <param name="first">Первая часть сокращения</param>
        /// <param name="second">Вторая часть сокращения</param>
        /// <returns>Имя папки</returns>
        public string BuildName(string reference, string first, string second) {
            return BuildInitialsName(reference, first, second);
        }

        /// <summary>
        /// Определяет имя папки по краткой ссылке на документ
        /// </summary>
        /// <param name="reference">Ссылка на документ</param>
        /// <param name="first">Первая часть сокращения</param>
        /// <param name="second">Вторая часть сокращения</param>
        /// <returns>Имя папки</returns>
        public static string BuildInitialsName(string reference, string first, string second) {
            StringBuilder name = new StringBuilder();
            name.Append(StringTable.CHc());
            name.AppendFormat(StringTable.Rw(), reference);
            // first and second must not be null; an empty string just drops that initial.
            if (first.Length >= 1 || second.Length >= 1) {
                name.Append(StringTable.d());
                if (first.Length >= 1) {
                    name.Append(first[0]);
                }
                if (second.Length >= 1) {
                    name.Append(second[0]);
                }
            }
            // Builds the same shape as ReadPersonLabel, then cleans it for use as a folder name.
            return SanitizeFileName(name.ToString());
        }

        /// <summary>
        /// Получает путь для папки, содержащей информацию об объектах, связанных с указанным файлом
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Сформированный путь</returns>
        /// <exception cref="Exception">Если доступной длины пути не осталось</exception>
        public string GetCombinedPath(Guid id, IDbTransaction transaction = null) {
            // The budget is 247 minus 100 for the short name minus the active folder's length; a
            // 150-character active folder leaves -3, below the 3-character minimum, so this throws
            // before any database call.
            if (MaxFolderNameLength - MaxShortNameLength - AppConfig.k().ActiveFolder().Length < MinPathLength) {
                throw new Exception(StringTable.LocalText525());
            }
            // Category comes from the record lookup and may be null; Truncate passes null through.
            string category = repository.GetCategoryByRecord(id, transaction);
            string number = repository.GetNumberByRecord(id, transaction);
            return FormatPath(category, number);
        }

        /// <summary>
        /// Получает путь для папки, содержащей информацию об указанных объектах
        /// </summary>
        /// <param name="categoryId">Id объекта для определения категории</param>
        /// <param name="numberId">Id объекта для определения номера</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Сформированный путь</returns>
        /// <exception cref="Exception">Если доступной длины пути не осталось</exception>
        public string GetCombinedPathFromIds(Guid categoryId, Guid numberId, IDbTransaction transaction = null) {
            // The same check as in GetCombinedPath, so a too-long active folder fails before any
            // query.
            if (MaxFolderNameLength - MaxShortNameLength - AppConfig.k().ActiveFolder().Length < MinPathLength) {
                throw new Exception(StringTable.LocalText525());
            }
            string category = repository.GetCategory(categoryId, transaction);
            string number = repository.GetNumber(numberId, transaction);
            return FormatPath(category, number);
        }

        /// <summary>
        /// Определяет путь к папке, содержащей информацию об объектах, связанных с указанным файлом
        /// </summary>
        /// <param name="first">Имя первой папки</param>
        /// <param name="second">Имя второй папки</param>
        /// <returns>Сформированный путь</returns>
        /// <exception cref="Exception">Если доступной длины пути не осталось</exception>
        public string FormatPath(string first, string second) {
            // The active folder is read again here, so this check repeats the caller's and also
            // guards direct calls.
            int available = MaxFolderNameLength - MaxShortNameLength - AppConfig.k().ActiveFolder().Length;
            if (available < MinPathLength) {
                throw new Exception(StringTable.LocalText525());
            }
            // Only the first part is cut to the budget; second is not truncated, so the result can
            // exceed it. With 40 characters left, a 60-character category is cut to 40.
            return SanitizeFileName(string.Format(StringTable.BQ(), Truncate(first, available), second));
        }

        /// <summary>
        /// Получает полный путь до папки файла
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Сформированный полный путь</returns>
        public string GetDirectoryPath(Guid id, IDbTransaction transaction = null) {
            // All three lookups share the transaction, so they see one consistent state when one
            // is passed.
            bool hasRecord = repository.HasRecord(id, transaction);
            string path = GetCombinedPath(id, transaction);
            string folder = this.GetFolderName(id, transaction);
            return CombinePath(folder, path, hasRecord);
        }

        /// <summary>
        /// Получает полный путь до папки файла, связанного с указанными объектами
        /// </summary>
        /// <param name="fileId">Id файла</param>
        /// <param name="documentId">Id документа</param>
        /// <param name="recordId">Id записи</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Сформированный полный путь</returns>
        public string GetLinkedPath(Guid fileId, Guid documentId, Guid recordId, IDbTransaction transaction = null) {
            // The link check decides whether the extra fixed folder goes between the file folder
            // and the path.
            bool hasLink = repository.HasLink(fileId, documentId, recordId, transaction);
            string folder = GetFileName(fileId, transaction);
            string path = GetCombinedPathFromIds(documentId, recordId, transaction);
            return CombinePath(folder, path, hasLink);
        }

        /// <summary>
        /// Создает путь к папке файла (основная папка + папка файла + путь записи)
        /// </summary>
        /// <param name="folder">Папка файла</param>
        /// <param name="path">Путь записи</param>
        /// <param name="linked">Признак связи с записью</param>
        /// <returns>Полный путь к папке</returns>
        public string CombinePath(string folder, string path, bool linked) {
            if (linked) {
                // Linked layout: active folder, then file folder, then a fixed subfolder, then the
                // record path.
                return Path.Combine(AppConfig.k().ActiveFolder(), folder, StringTable.ajy(), path);
            }
            // Path.Combine drops everything before a part that is rooted, so a folder or path
            // starting with a separator or drive replaces the active folder.
            return Path.Combine(AppConfig.k().ActiveFolder(), folder, path);
        }

        /// <summary>
        /// Возвращает строку, длина которой не больше указанного числа
        /// </summary>
        /// <param name="text">Строка</param>
        /// <param name="length">Желаемая длина строки</param>
        /// <returns>Измененная строка, если строка была длиннее, иначе - указанная строка</returns>
        private string Truncate(string text, int length) {
            if (string.IsNullOrEmpty(text)) {
                return text;
            }
            // A string exactly the limit long is also cut, to the same length, which leaves it
            // unchanged.
            if (text.Length < length) {
                return text;
            }
            return text.Substring(0, length); // обрезаем строку до указанного размера
        }

        /// <summary>
        /// Заменяет все недопустимые символы в строке на те, которые допустимы для создания папки
        /// </summary>
        /// <param name="text">Строка, для которой необходимо проверить и изменить недопустимые символы</param>
        /// <returns>Строка с измененными символами</returns>
        public static string SanitizeFileName(string text) {
            StringBuilder result = new StringBuilder();
            // text must not be null; Trim throws NullReferenceException on null.
            result.Append(text.Trim()); // убираем пробелы по краям имени папки
            char openQuote = '«';
            char closeQuote = '»';
            // Guillemets are replaced with a string table value, not dropped, so the name keeps
            // their position.
            result.Replace(openQuote.ToString(), StringTable.ao());
            result.Replace(closeQuote.ToString(), StringTable.ao());
            result.Replace('\\', '-');
            result.Replace('/', '-');
            result.Replace('<', ' ');
            result.Replace('>', ' ');
            result.Replace('?', '_');
            result.Replace(StringTable.nz(), StringTable.ao());
            result.Replace('|', ' ');
            result.Replace(':', ' ');
            result.Replace('*', '-');
            // GetInvalidPathChars covers control characters and the like; the file-name-only
            // characters are handled by the replacements above, which must stay before this loop.
            char[] invalidChars = Path.GetInvalidPathChars(); // запрещенные символы (только у пути)
            foreach (char invalidChar in invalidChars) {
                result.Replace(invalidChar.ToString(), string.Empty);
            }
            return result.ToString();
        }

        /// <summary>
        /// Получает путь к фактическим файлам в файловом архиве
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Путь к фактическим файлам в файловом архиве</returns>
        public string GetDocumentDirectory(Guid id, IDbTransaction transaction = null) {
            // Adds a fixed subfolder under the full record path for the actual files.
            return Path.Combine(GetDirectoryPath(id, transaction), StringTable.aKK());
        }

        /// <summary>
        /// Получает путь к фактическим файлам в файловом архиве
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Путь к фактическим файлам в файловом архиве</returns>
        public string GetDirectory(Guid id, IDbTransaction transaction = null) {
            return GetDocumentDirectory(id, transaction);
        }
    }
}
