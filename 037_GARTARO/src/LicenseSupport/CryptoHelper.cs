using System;
using System.Security.Cryptography;
using System.Text;

namespace LicenseSupport
{
    internal static class CryptoHelper
    {
        /// <summary>
        /// Расшифровать строку в формате Base64 и получить текст
        /// </summary>
        internal static string DecryptText(SymmetricAlgorithm algorithm, string cipherText, Encoding encoding)
        {
            byte[] plainBytes = DecryptBase64(algorithm, cipherText);
            return encoding.GetString(plainBytes);
        }

        /// <summary>
        /// Расшифровать массив байт и получить текст
        /// </summary>
        internal static string DecryptText(SymmetricAlgorithm algorithm, byte[] cipherBytes, Encoding encoding)
        {
            byte[] plainBytes = DecryptBytes(algorithm, cipherBytes);
            return encoding.GetString(plainBytes);
        }

        /// <summary>
        /// Расшифровать строку в формате Base64
        /// </summary>
        internal static byte[] DecryptBase64(SymmetricAlgorithm algorithm, string cipherText)
        {
            byte[] cipherBytes = Convert.FromBase64String(cipherText);
            return DecryptBytes(algorithm, cipherBytes);
        }

        /// <summary>
        /// Расшифровать массив байт
        /// </summary>
        internal static byte[] DecryptBytes(SymmetricAlgorithm algorithm, byte[] cipherBytes)
        {
            ICryptoTransform decryptor = algorithm.CreateDecryptor();
            using (decryptor)
            {
                return decryptor.TransformFinalBlock(cipherBytes, 0, cipherBytes.Length);
            }
        }
    }
}
