using System.Security.Cryptography;
using System.Text;
using App.Resources;

namespace App.Bridge
{
    /// <summary>
    /// Расчёт хэш-суммы.
    /// Класс-обёртка для MD5.
    /// </summary>
    public static class Md5Hasher
    {
        /// <summary>
        /// One hasher and one builder are cached and reused across calls, so ComputeHex is not
        /// thread-safe.
        /// </summary>
        private static MD5 md5 = null;
        private static StringBuilder builder = null;

        /// <summary>
        /// Returns the lowercase hex MD5 of the data. For example, 16 hash bytes give 32 characters
        /// when the format is two-digit hex.
        /// </summary>
        public static string ComputeHex(byte[] data)
        {
            if (null == md5)
            {
                md5 = MD5.Create();
            }

            if (null == builder)
            {
                builder = new StringBuilder();
            }

            // The shared builder is cleared before each use so output from the previous call does
            // not leak in.
            builder.Length = 0;
            byte[] hash = md5.ComputeHash(data);
            foreach (byte value in hash)
            {
                builder.Append(value.ToString(StringTable.bep()).ToLower());
            }

            return builder.ToString();
        }
    }
}
