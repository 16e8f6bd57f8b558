/*
 * Chooses the text encoding for a zip archive's entry names by first reading the names as UTF-8.
 * If any name contains a character from U+FFF0 through U+FFFF, a range that includes U+FFFD, the
 * replacement character .NET's UTF-8 decoder substitutes for invalid bytes, the current culture's
 * OEM code page is returned instead.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace MIRENOR.App.Core.ZIP
{
    internal class ZipEncoding
    {
        public static Encoding Determine(string zipFilePath)
        {
            if (string.IsNullOrEmpty(zipFilePath))
            {
                throw new ArgumentNullException("Путь до файла архива не указан.");
            }
            if (!File.Exists(zipFilePath))
            {
                throw new FileNotFoundException("Файл архива по указанному пути не найден.");
            }
            var isUTF = true;
            using (ZipArchive file = ZipFile.Open(zipFilePath, ZipArchiveMode.Read, Encoding.UTF8))
            {
                foreach (var entry in file.Entries)
                {
                    // Any one suspect entry makes the result false; an archive with no entries
                    // stays UTF-8.
                    isUTF &= IsUtfEntry(entry);
                }
            }
            if (isUTF)
            {
                return Encoding.UTF8;
            }
            else
            {
                return Encoding.GetEncoding(System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.OEMCodePage);
            }
        }

        private static bool IsUtfEntry(ZipArchiveEntry entry)
        {
            // A null entry or name counts as not UTF-8, which forces the OEM fallback.
            if (entry == null) return false;
            if (entry.FullName == null) return false;
            var nameArray = entry.FullName.ToCharArray();
            
            foreach(var c in nameArray)
            {
                if(IsSpecialUTFErrorEncodingCharacter(c))
                {
                    return false;
                }
            }
            return true;
        }

        private static bool IsSpecialUTFErrorEncodingCharacter(char c)
        {
            var _c = (Int32)c;
            return _c >= 0xFFF0 && _c <= 0xFFFF;
        }
    }
}
