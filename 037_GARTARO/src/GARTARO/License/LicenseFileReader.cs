/*
 * Loads the license from two encrypted files in the user's application data folder and maps it
 * into a License object. ReadLicense calls ReadLicenseFile and ReadContractNumber. Both pass file
 * text through ReadAndDecryptFile, which triple-DES decrypts Base64 text via CryptoHelper. The
 * license file yields JSON whose envelope carries a second, AES-encrypted JSON payload and an RSA
 * signature over that payload's plaintext, checked with a key parsed by PublicKeyParser. A failing
 * stage is rethrown as an ApplicationException holding the cause, so callers never receive a
 * partly filled License.
 */
using LicenseSupport;
using GARTARO.License.GARTAROModels;
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace GARTARO.License
{
    /// <summary>
    /// Читатель лицензии из файлов
    /// </summary>
    public class LicenseFileReader : ILicenseReader
    {
        /// <summary>
        /// Both files must be read successfully before any field is filled. The end date is
        /// usage_date plus hours_active_license: usage_date 1 March 00:00 with 720 hours gives 31
        /// March 00:00.
        /// </summary>
        public License ReadLicense()
        {
            var license = new License();

            license_file lic = this.ReadLicenseFile();
            string contractNumber = this.ReadContractNumber();

            // Trial length counted from trial_date_start, so a start of 1 January gives a
            // TrialFinishDate of 15 February.
            int gracePeriodInDays = 45;

            license.LicenseId = lic.license_unpacked != null ? lic.license_unpacked.license_id : null;
            license.LicenseDateStart = lic.usage_date;
            license.LicenseDateFinish = lic.usage_date.AddHours(lic.hours_active_license);
            license.ContractNumber = contractNumber;
            license.Version = lic.license_unpacked.version;
            license.Edition = lic.license_unpacked.edition;
            license.SupportFinishDate = this.ParseDate(lic.license_unpacked.tech_support);
            var trialFinishDate = this.ParseDate(lic.license_unpacked.trial_date_start);
            // An absent or unparseable trial start leaves TrialFinishDate null, which
            // LicenseValidator treats as no trial to check.
            if (trialFinishDate.HasValue)
            {
                license.TrialFinishDate = trialFinishDate.Value.AddDays(gracePeriodInDays);
            }
            license.MimelioFinishDate = this.ParseDate(lic.license_unpacked.mimelio_date_end);
            license.GartaroSubscriptionFinishDate = this.ParseDate(lic.license_unpacked.subscription_date_end);
            license.TerminalsCount = lic.license_unpacked.terminal_count;
            license.MaxDebtors = lic.license_unpacked.debtors_count;
            license.MaxManagers = lic.license_unpacked.manager_count;
            license.PCName = lic.license_unpacked.pcname;
            license.MAC = lic.license_unpacked.mac;
            license.ProcessorId = lic.license_unpacked.processor_id;
            license.UniqueDriveId = lic.license_unpacked.unique_drive_id;
            // Any non-empty blocked value marks the license blocked whatever its text, so even a
            // value such as "0" counts.
            license.IsBlocked = !string.IsNullOrEmpty(lic.license_unpacked.blocked);

            return license;
        }

        /// <summary>
        /// Returns null for null or empty text and for text that DateTime.TryParse rejects. Parsing
        /// follows the current culture, so the same string can yield different dates under
        /// different regional settings.
        /// </summary>
        private DateTime? ParseDate(string date)
        {
            if (!string.IsNullOrEmpty(date))
            {
                DateTime d = DateTime.MinValue;
                if (DateTime.TryParse(date, out d))
                {
                    return d;
                }
            }

            return null;
        }

        /// <summary>
        /// Прочитать данные из файла лицензии
        /// </summary>
        /// <returns></returns>
        internal license_file ReadLicenseFile()
        {
            // The folder and file names come from the string table and sit under the roaming
            // application data folder. ReadContractNumber builds the same folder.
            string localAppData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTables.StringTable.GetString23());
            string licFile = Path.Combine(localAppData, StringTables.StringTable.GetString24());

            // The folder is checked first, so a missing folder and a missing file raise distinct
            // exceptions.
            if (!Directory.Exists(localAppData))
                throw new DirectoryNotFoundException(StringTables.StringTable.GetString25());
            if (!File.Exists(licFile))
                throw new FileNotFoundException(StringTables.StringTable.GetString26());

            //Deserialize license envelope
            license_file file = null;

            try
            {
                // Outer layer: the whole file is triple-DES decrypted, then parsed as license_file
                // JSON.
                file = JsonFunctions.ReadFromString<license_file>(this.ReadAndDecryptFile(licFile));
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString27(), ex);
            }

            //Decipher license
            string plainText = null;
            try
            {
                // Inner layer: the envelope's license text is AES decrypted and parsed into
                // license_unpacked. The signature is then checked against this same plaintext, so
                // any change made after signing fails verification.
                plainText = this.DecryptAes(file.license_envelope.license);
                file.license_unpacked = JsonFunctions.ReadFromString<license_unpacked>(plainText);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString28(), ex);
            }

            //Check signature
            if (!this.VerifySignature(plainText, file.license_envelope.license_signature))
                throw new ApplicationException(StringTables.StringTable.GetString29());

            // license_unpacked is always set here, because every earlier failure throws.
            return file;
        }

        /// <summary>
        /// Прочитать данные из файла договора
        /// </summary>
        /// <returns></returns>
        internal string ReadContractNumber()
        {
            string localAppData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), StringTables.StringTable.GetString23());
            string licFile = Path.Combine(localAppData, StringTables.StringTable.GetString24());
            // The contract file sits beside the license file, and its entire decrypted text is
            // returned as the contract number.
            string contractFile = Path.Combine(localAppData, StringTables.StringTable.GetString30());

            if (!Directory.Exists(localAppData))
                throw new DirectoryNotFoundException(StringTables.StringTable.GetString25());
            if (!File.Exists(contractFile))
                throw new FileNotFoundException(StringTables.StringTable.GetString31());

            try
            {
                return this.ReadAndDecryptFile(contractFile);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString32(), ex);
            }
        }

        /// <summary>
        /// Проверка подписи
        /// </summary>
        /// <param name="data"></param>
        /// <param name="signature"></param>
        /// <returns></returns>
        private bool VerifySignature(string data, string signature)
        {
            // The signature arrives Base64 encoded and covers the UTF-8 bytes of the decrypted
            // license JSON.
            byte[] dataSource = Encoding.UTF8.GetBytes(data);
            byte[] signatureValue = Convert.FromBase64String(signature);

            // The public key comes from PEM text in the string table, and the provider is disposed
            // after this single check.
            RSACryptoServiceProvider RSA = PublicKeyParser.FromPem(this.GetPublicKey());
            using (RSA)
            {
                // The hash algorithm name from the string table is mapped to its OID for
                // VerifyData, which returns false rather than throwing when the signature does not
                // match.
                string hashName = CryptoConfig.MapNameToOID(StringTables.StringTable.GetString33());
                return RSA.VerifyData(dataSource, hashName, signatureValue);
            }
        }

        /// <summary>
        /// Прочитать и расшифровать файл
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        internal string ReadAndDecryptFile(string filePath)
        {
            // The whole file text is passed on as Base64 ciphertext, so the file must hold nothing
            // else.
            string key = File.ReadAllText(filePath);
            return this.DecryptTripleDes(key);
        }

        /// <summary>
        /// Расшифровать содержимое файла
        /// </summary>
        /// <param name="cipherText"></param>
        /// <returns></returns>
        internal string DecryptTripleDes(string cipherText)
        {
            TripleDESCryptoServiceProvider DES = new TripleDESCryptoServiceProvider();
            // CBC with the provider's default padding. The UTF-8 bytes of the IV and key strings
            // must have lengths the algorithm accepts, otherwise the setters throw before
            // decryption starts.
            DES.Mode = CipherMode.CBC;

            byte[] iv = Encoding.UTF8.GetBytes(StringTables.StringTable.GetString34());
            byte[] pass = Encoding.UTF8.GetBytes(StringTables.StringTable.GetString35());

            DES.IV = iv;
            DES.Key = pass;

            // The finally block zeroes the local IV and key arrays and disposes the provider,
            // whether decryption succeeds or throws.
            try
            {
                return CryptoHelper.DecryptText(DES, cipherText, Encoding.UTF8);
            }
            finally
            {
                // Obscure key fragments in storage
                this.ClearBytes(iv);
                this.ClearBytes(pass);
                DES.Dispose();
            }
        }

        /// <summary>
        /// Расшифровать лицензию
        /// </summary>
        /// <param name="cipherText"></param>
        /// <returns></returns>
        internal string DecryptAes(string cipherText)
        {
            AesCryptoServiceProvider Aes = new AesCryptoServiceProvider();

            // As with triple DES, these byte lengths must match what AES accepts for an IV and a
            // key.
            byte[] iv = Encoding.UTF8.GetBytes(StringTables.StringTable.GetString36());
            byte[] key = Encoding.UTF8.GetBytes(StringTables.StringTable.GetString37());

            Aes.IV = iv;
            Aes.Key = key;
            Aes.Padding = PaddingMode.PKCS7;
            Aes.Mode = CipherMode.CBC;

            try
            {
                return CryptoHelper.DecryptText(Aes, cipherText, Encoding.UTF8);
            }
            finally
            {
                // Obscure key fragments in storage
                this.ClearBytes(iv);
                this.ClearBytes(key);
                Aes.Dispose();
            }
        }

        internal string GetPublicKey()
        {
            return StringTables.StringTable.GetString38();
        }

        /// <summary>
        /// Обнулить массив данных
        /// </summary>
        /// <param name="data"></param>
        internal void ClearBytes(byte[] data)
        {
            // Overwrites the array in place; a null array throws.
            for (int i = 0; i < data.Length; i++)
            {
                data[i] = 0;
            }
        }
    }
}
