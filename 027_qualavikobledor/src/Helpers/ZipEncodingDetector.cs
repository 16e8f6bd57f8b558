using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace qualavik.obledor.Helpers
{
    /// <summary>
    ///Детектор кодировки для чтения названия файлов в архиве
    /// </summary>
    /// <remarks>
    /// https://download.microsoft.com/download/D/1/F/D1F24D93-B88A-486A-801E-AF47105EA7C0/%5BMS-ZIP%5D.pdf
    /// 4.4.4 general purpose bit flag: (2 bytes):
    /// Bit 11:Language encoding flag(EFS).If this bit is set,
    /// the filename and comment fields for this file   MUST  be encoded using UTF-8.
    /// </remarks>
    internal static class ZipEncodingDetector
    {
        /// <summary>
        /// Автоопределение кодировки для чтения имен файлов из архива
        /// </summary>
        /// <param name="zipFilePath">файл архива</param>
        /// <returns>кодировка</returns>
        /// https://stackoverflow.com/a/19809033
        public static Encoding Detect(string zipFilePath)
        {
            if (string.IsNullOrEmpty(zipFilePath))
            {
                // Null and empty paths are both rejected before any file access.
                throw new ArgumentNullException("Путь до файла архива не указан.");
            }
            if (!File.Exists(zipFilePath))
            {
                throw new FileNotFoundException("Файл архива по указанному пути не найден.");
            }

            var isUtf = true;
            // Names are read as UTF-8 first; entries that were not really UTF-8 then show
            // characters from the 0xFFF0–0xFFFF range.
            using (ZipArchive zip = ZipFile.Open(zipFilePath, ZipArchiveMode.Read, Encoding.UTF8))
            {
                foreach (var entry in zip.Entries)
                {
                    // A single non-UTF entry makes the whole archive fall back, so one encoding is
                    // used for every name.
                    isUtf &= IsUtfEntry(entry);
                }
            }

            // The fallback is the OEM code page of the current thread culture, so the result
            // depends on the user's locale.
            return isUtf
                ? Encoding.UTF8
                : Encoding.GetEncoding(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.OEMCodePage);
        }

        /// <summary>
        /// Определяет, является ли Entry UTF8.
        /// </summary>
        /// <param name="entry">ZipArchiveEntry какой проверяем.</param>
        /// <returns>true если UTF, false иначе.</returns>
        /// https://stackoverflow.com/a/19809033
        internal static bool IsUtfEntry(ZipArchiveEntry entry)
        {
            if (entry == null)
            {
                // A missing entry or name counts as not UTF, which pushes the archive to the
                // fallback encoding.
                return false;
            }
            if (entry.FullName == null)
            {
                return false;
            }

            foreach (char s in entry.FullName.ToCharArray())
            {
                if (IsSpecialUTFErrorEncodingCharacter(s))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Является ли символ специальным ошибочным для UTF-16LE
        /// https://stackoverflow.com/a/19809033
        /// </summary>
        /// <param name="c">Символ для проверки.</param>
        /// <returns>True если символ ошибочный, в противном случае false.</returns>
        private static bool IsSpecialUTFErrorEncodingCharacter(char c)
        {
            var code = (int)c;

            // Example: the replacement character 0xFFFD falls in this range and marks the name as
            // not UTF.
            return (code >= 0xFFF0 && code <= 0xFFFF);
        }
    }
}
