using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;

namespace valvinia.evrono.Classes
{
    class Utils
    {
        public static string GetSHA256(string filePath)
        {
            using (var sha256 = SHA256.Create())
            {
                using (var stream = File.OpenRead(filePath))
                {
                    var hashBytes = sha256.ComputeHash(stream);
                    // Lowercase hex without dashes, 64 characters long. For example, an empty
                    // input gives a fixed 64-character digest.
                    return BitConverter.ToString(hashBytes).Replace("-", "").ToLowerInvariant();
                }
            }
        }

        public static string GetSHA256(byte[] data)
        {
            using (var sha256 = SHA256.Create())
            {
                var hashBytes = sha256.ComputeHash(data);
                return BitConverter.ToString(hashBytes).Replace("-", "").ToLowerInvariant();
            }
        }

        public static string Quote(string value)
        {
            // Null or whitespace-only values become a pair of quotes. Other values are quoted only
            // if they contain a space or a tab.
            if (string.IsNullOrWhiteSpace(value))
                return "\"\"";
            
            if (value.Contains("\""))
                value = value.Replace("\"", "\\\"");
            
            if (value.Contains(" ") || value.Contains("\t"))
                return $"\"{value}\"";
            
            return value;
        }

        public static string EscapeJSON(string text)
        {
            // Only backslashes and quotes are escaped. Control characters such as newlines pass
            // through unchanged. A null text throws.
            return text.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }

        /// <summary>
        /// Нормализует путь для поддержки длинных путей (>260 символов) в Windows.
        /// Использует префикс \\?\ для поддержки длинных путей.
        /// </summary>
        public static string NormalizePath(string path)
        {
            // Null or blank input returns "", and callers then work on an empty path.
            if (string.IsNullOrWhiteSpace(path))
                return "";

            // Если путь уже содержит префикс \\?\, возвращаем как есть
            if (path.StartsWith(@"\\?\"))
                return path;

            // Получаем полный путь
            string fullPath;
            try
            {
                // GetFullPath resolves relative paths against the current directory, so results
                // depend on where the process started.
                fullPath = Path.GetFullPath(path);
            }
            catch (PathTooLongException)
            {
                // Если путь уже слишком длинный, пробуем использовать префикс напрямую
                fullPath = path;
            }

            // the \\?\ prefix is Windows' own; other systems take the full path as it is
            if (Path.DirectorySeparatorChar != '\\')
                return fullPath;

            // Если путь начинается с обратного слеша (UNC путь)
            if (fullPath.StartsWith(@"\\"))
            {
                // UNC путь: \\server\share -> \\?\UNC\server\share
                return @"\\?\UNC\" + fullPath.Substring(2);
            }
            else
            {
                // Локальный путь: C:\path -> \\?\C:\path
                return @"\\?\" + fullPath;
            }
        }
    }
}
