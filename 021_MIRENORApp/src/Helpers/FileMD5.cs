/*
 * Computes the MD5 digest of a file on disk and renders it as a hex string, returning null when
 * the file does not exist.
 */
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace MIRENOR.App.Helpers
{
    internal static class FileMD5
    {
        /// <summary>
        /// Проверяет MD5 сумму файла.
        /// </summary>
        /// <param name="filePath">Путь к файлу.</param>
        /// <returns>MD5 сумма проверяемого файла. В случае ошибки - возвращает NULL.</returns>
        public static string GetHashSum(string filePath)
        {
            if (File.Exists(filePath))
            {
                using (var md5 = MD5.Create())
                {
                    using (var stream = File.OpenRead(filePath))
                    {
                        var hash = md5.ComputeHash(stream);
                        var stringBuilder = new StringBuilder();
                        for (var i = 0; i < hash.Length; i++)
                        {
                            // Format "X2" writes each byte as two uppercase hex digits (10 becomes
                            // "0A"), so the 16-byte MD5 digest yields a 32-character string.
                            stringBuilder.Append(hash[i].ToString("X2"));
                        }
                        return stringBuilder.ToString();
                    }
                }
            }
            return null;
        }
    }
}
