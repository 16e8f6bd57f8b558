/*
 * Reads a contract number stored in a text file under the user's application-data folder as Base64
 * text of TripleDES-CBC ciphertext. ReadContractAMA first checks that the folder and file exist
 * and throws the matching not-found exception otherwise. It then passes the path down a chain: the
 * text is read, decoded from Base64, decrypted with a fixed key and IV, and turned into a UTF-8
 * string.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers
{
    class ReferenceDataCacheController
    {
        public static string ReadContractAMA()
        {
            var path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo", "AMA");

            if (!Directory.Exists(path))
            {
                throw new DirectoryNotFoundException("Папка с данными программы Помощник Арбитражного Управляющего не найдена.");
            }

            var filePath = Path.Combine(path, "contract.txt");

            if (!File.Exists(filePath))
            {
                throw new FileNotFoundException("Файл с номером договора программы Помощник Арбитражного Управляющего не найден.");
            }

            try
            {
                // Both the Base64 decoding and the decryption run inside this try. A
                // FormatException or CryptographicException therefore reaches the caller as an
                // ApplicationException, with the original as its inner exception.
                return DecryptTripleDesByFile(filePath);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Ошибка при расшифровке номера договора.", ex);
            }
        }

        internal static string DecryptTripleDesByFile(string base64FilePath)
        {
            var dataBase64 = File.ReadAllText(base64FilePath);

            return DecryptTripleDesByBase64(dataBase64);
        }

        internal static string DecryptTripleDesByBase64(string base64EncData)
        {
            TripleDESCryptoServiceProvider provider = new TripleDESCryptoServiceProvider();
            provider.Mode = CipherMode.CBC;

            var ivBytes = Encoding.UTF8.GetBytes("IV_PLACE");
            var keyBytes = Encoding.UTF8.GetBytes("KEY_PLACEHOLDER_24_BYTES");

            provider.IV = ivBytes;
            provider.Key = keyBytes;

            try
            {
                return DecryptToString(provider, base64EncData, Encoding.UTF8);
            }
            finally
            {
                // The byte arrays are zeroed and the provider is disposed here on success and
                // failure alike.
                ZeroArray(ivBytes);
                ZeroArray(keyBytes);
                provider.Dispose();
            }
        }

        internal static void ZeroArray(byte[] byteArray)
        {
            for (int i = 0; i < byteArray.Length; i++)
            {
                byteArray[i] = 0;
            }
        }

        internal static string DecryptToString(SymmetricAlgorithm cryptProv, string encryptedBase64, Encoding encoding)
        {
            var result = Decrypt(cryptProv, encryptedBase64);
            return encoding.GetString(result);
        }

        internal static byte[] Decrypt(SymmetricAlgorithm cryptProv, string encryptedBase64)
        {
            
            // Convert.FromBase64String skips whitespace, so a trailing newline in the file does
            // not break decoding.
            var data = Convert.FromBase64String(encryptedBase64);

            Decrypt(cryptProv, data);

            return Decrypt(cryptProv, data);
        }

        internal static byte[] Decrypt(SymmetricAlgorithm cryptProv, byte[] encryptedData)
        {
            using (ICryptoTransform cryptoTransform = cryptProv.CreateDecryptor())
            {
                // TransformFinalBlock decrypts the whole buffer at once and removes the padding.
                // Input that is not a whole number of 8-byte blocks, or that has invalid padding,
                // throws a CryptographicException.
                return cryptoTransform.TransformFinalBlock(encryptedData, 0, encryptedData.Length);
            }
        }
    }
}
