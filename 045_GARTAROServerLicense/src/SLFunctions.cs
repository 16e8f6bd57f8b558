/*
 * Builds and sends license-server requests for this machine and checks the license data that comes
 * back. Most public methods start from CreateBaseLicenseRequest, which copies the product and
 * hardware fields into a license_request, then add call-specific fields, encrypt the result and
 * post it under one action through RunRequest. The hardware identifiers are computed once in
 * static initializers and shared by every instance, while edition, version, contract number,
 * machine info and procedures belong to each instance. Envelopes from the server are decoded by
 * DecryptLicenseGARTARO, which AES-decrypts the payload and keeps it only if its signature
 * verifies against a public key embedded as a resource. Initializing the type also fetches license
 * parameters, because UseOldRegMethod reads licenseParams, so the first use of the class makes a
 * network request.
 */
using GARTARO.ServerLicense.DiagnosticModel;
using GARTARO.ServerLicense.Models;
using log4net;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.Management;
using System.IO;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using static GARTARO.ServerLicense.Models.license_params;
using static GARTARO.ServerLicense.Requests.LicenseRequestExtensions;
using GARTARO.ServerLicense.Requests;

namespace GARTARO.ServerLicense
{
    /// <summary>
    /// Static fields are initialized in the order they are written, so LOG exists before the
    /// hardware probes that log through it, and _processor_id is set before get_drive reads it.
    /// </summary>
    public class SLFunctions
    {
        /// <summary>
        /// Read once when the type is initialized, so later changes to
        /// Settings.Instance.ServerLicenseUrl are not seen through this field.
        /// </summary>
        public static readonly string _url = Settings.Instance.ServerLicenseUrl;
        private static ILog LOG = log4net.LogManager.GetLogger(typeof(SLFunctions));
        /// <summary>
        /// Leaves edition, version and contract number null, and requests built afterwards carry
        /// those nulls.
        /// </summary>
        public SLFunctions()
        {
        }

        public SLFunctions(string edition, string version, string contract_number = null)
        {
            _edition = edition;
            _version = version;
            _contract_number = contract_number;
        }

        /// <summary>
        /// Takes a fresh snapshot of the current instance and static fields on every call, so
        /// changes made through SetParams, SetProcedures or GetLicense show up in every later
        /// request. Callers then chain With* extensions and Encrypt on the returned value.
        /// </summary>
        private license_request CreateBaseLicenseRequest()
        {
            var baseModel = new license_request()
            {
                ama_edition = _edition,
                ama_version = _version,
                machine_info = _machine_info,
                pcname = _pcname,
                mac_adress = _mac_adress,
                all_mac_addreses = _all_mac_addreses,
                processor_id = _processor_id,
                contract_number = _contract_number,
                unique_drive_id = _unique_drive_id,
                isPostgres = _isPostgres,
                procedures = _procedures,
                current_state_register = _current_state_register,
            };
            return Create(baseModel);
        }


        /// <summary>
        /// Размещение запроса на сервере
        /// </summary>
        /// <param name="action"></param>
        /// <param name="licenseRequestInfo"></param>
        /// <returns></returns>
        private static string RunRequest(string action, string licenseRequestInfo = "")
        {
            // The action always goes in the query string. Only non-blank request data is sent as
            // the licenseRequest form field.
            var actionParams = string.Format("?action={0}", action);
            var postParams = string.Format("licenseRequest={0}", licenseRequestInfo);

            // An empty or all-whitespace payload takes the one-argument ExecuteWebRequest
            // overload, which GetVersions, GetPGVersions, GetDataOfTrialManager, GetCurrentDate
            // and GetLicenseParams depend on.
            if (string.IsNullOrEmpty(licenseRequestInfo.Trim())) return Util.ExecuteWebRequest(actionParams);

            return Util.ExecuteWebRequest(actionParams, postParams);
        }
        /// <summary>
        /// Задаёт параметры для лицензирования
        /// </summary>
        /// <param name="machine_info"></param>
        /// <param name="isPostgres"></param>
        public void SetParams(string machine_info, bool isPostgres = false)
        {
            // Until this runs, requests carry a null machine_info and isPostgres false.
            _machine_info = machine_info;
            _isPostgres = isPostgres;
        }

        private string _edition;
        private string _version;
        private string _machine_info;
        /// <summary>
        /// Captured per instance at construction, and it is also the name IsValidLicenseFromFile
        /// compares against.
        /// </summary>
        private string _pcname = Environment.MachineName;
        /// <summary>
        /// Hardware identifiers are static, so they are probed once per process and any change made
        /// while it runs is not picked up.
        /// </summary>
        private static string _mac_adress = mac_adress();
        private static string _all_mac_addreses = all_mac_addreses();
        private static string _processor_id = processor_id();
        private string _contract_number;
        /// <summary>
        /// Must stay after _processor_id, because get_drive reads that field while building its
        /// value.
        /// </summary>
        private static string _unique_drive_id = get_drive();
        private bool _isPostgres = false;
        private List<managers> _procedures;
        public void SetProcedures(List<managers> proceduresList)
        {
            _procedures = proceduresList;
        }
        /// <summary>
        /// Only GetLicense assigns this, and the value then stays in every later request made by
        /// the same instance.
        /// </summary>
        private string _current_state_register;

        /// <summary>
        /// Произвести поиск договора с установленным ключём
        /// </summary>
        /// <returns></returns>
        public string FindContractByMachineInfo()
        {
            var dataModel = CreateBaseLicenseRequest().Encrypt();
            return RunRequest(Actions.FindContractByMachineInfo, dataModel);
        }

        /// <summary>
        /// Получение лицензии
        /// </summary>
        /// <param name="CurrentStatusRegister"></param>
        /// <param name="email"></param>
        /// <param name="phone"></param>
        /// <param name="sender"></param>
        /// <returns></returns>
        public string GetLicense(string CurrentStatusRegister, string email = "", string phone = "", string sender = "")
        {
            // Stored in the field instead of being passed along, because CreateBaseLicenseRequest
            // reads it from there.
            _current_state_register = CurrentStatusRegister;
            // Empty email, phone and sender are still passed to the With* extensions, whatever
            // they do with empty values.
            var dataModel = CreateBaseLicenseRequest().WithEmail(email).WithPhone(phone).WithSender(sender).Encrypt();
            return RunRequest(Actions.GetLicense, dataModel);
        }



        /// <summary>
        /// Отправить проверочный код получения контракта
        /// </summary>
        /// <param name="Email"></param>
        /// <returns></returns>
        public string SendConfirmCode(string Email)
        {
            var dataModel = CreateBaseLicenseRequest().WithEmail(Email).Encrypt();
            return RunRequest(Actions.SendConfirmCode, dataModel);
        }

        /// <summary>
        /// Отправить проверочный код получения контракта
        /// </summary>
        /// <param name="Phone"></param>
        /// <returns></returns>
        public string SendConfirmCodeSms(string Phone)
        {
            var dataModel = CreateBaseLicenseRequest().WithPhone(Phone).Encrypt();
            return RunRequest(Actions.SendConfirmCodeSms, dataModel);
        }
        /// <summary>
        /// Отправить проверочный код 
        /// </summary>
        /// <param name="Phone"></param>
        /// <returns></returns>
        public string SendConfirmCodeSmsTrial(string Phone)
        {
            var dataModel = CreateBaseLicenseRequest().WithPhone(Phone).Encrypt();
            return RunRequest(Actions.SendConfirmCodeSmsTrial, dataModel);
        }

        /// <summary>
        /// Подверждение кода для ПФ
        /// </summary>
        /// <param name="Phone"></param>
        /// <param name="Code"></param>
        /// <returns></returns>
        public string VerifyConfirmCodeSmsTrial(string Phone, string Code)
        {
            var dataModel = CreateBaseLicenseRequest().WithPhone(Phone).WithCode(Code).Encrypt();
            return RunRequest(Actions.VerifyConfirmCodeSmsTrial, dataModel);
        }

        /// <summary>
        /// Проверка ПФ по параметрам (для защиты от дурака)
        /// При условии что ПФ создан без ключа
        /// </summary>
        /// <returns></returns>
        public string CheckWorkplaceTrial()
        {
            var dataModel = CreateBaseLicenseRequest().Encrypt();
            return RunRequest(Actions.CheckWorkplaceTrial, dataModel);
        }




        /// <summary>
        /// Подверждение кода
        /// </summary>
        /// <param name="Email"></param>
        /// <param name="Code"></param>
        /// <returns></returns>
        public string VerifyConfirmCode(string Email, string Code)
        {
            var dataModel = CreateBaseLicenseRequest().WithEmail(Email).WithCode(Code).Encrypt();
            return RunRequest(Actions.VerifyConfirmCode, dataModel);
        }

        /// <summary>
        /// Подверждение кода
        /// </summary>
        /// <param name="Phone"></param>
        /// <param name="Code"></param>
        /// <returns></returns>
        public string VerifyConfirmCodeSms(string Phone, string Code)
        {
            var dataModel = CreateBaseLicenseRequest().WithPhone(Phone).WithCode(Code).Encrypt();
            return RunRequest(Actions.VerifyConfirmCodeSms, dataModel);
        }

        /// <summary>
        /// Данные о пробной версии менеджера баз
        /// </summary>
        /// <returns></returns>
        public string GetDataOfTrialManager()
        {
            // No request body is built here, so this call carries no machine identity.
            return RunRequest(Actions.GetDataOfTrialManager);
        }

        /// <summary>
        /// Получить информацию о договоре и лицензии менеджера баз
        /// </summary>
        /// <returns></returns>
        public string GetLicenseManager()
        {
            var model = CreateBaseLicenseRequest().Encrypt();
            return RunRequest(Actions.GetLicenseManager, model);
        }
        /// <summary>
        /// Сохранение идентификатора БД на сервере
        /// </summary>
        /// <param name="database_id"></param>
        /// <returns></returns>
        public string SaveDatabaseId(string database_id)
        {
            var model = CreateBaseLicenseRequest().WithDatabaseId(database_id).Encrypt();
            return RunRequest(Actions.SaveDatabaseId, model);
        }
        public string GetTrialDatabase()
        {
            var model = CreateBaseLicenseRequest().Encrypt();
            return RunRequest(Actions.GetDatabase, model);
        }

        public string GetPGVersions()
        {
            return RunRequest(Actions.GetAmaPGVersions);
        }
        public string GetVersions()
        {
            return RunRequest(Actions.GetAmaVersions);
        }
        public void SaveProcedure(stored_procedure proc)
        {
            var pj = JsonFunctions.WriteToString(proc);
            // These payloads are JSON encrypted with Util.EncriptString instead of a
            // license_request going through Encrypt. The server response is discarded.
            var dataModel = OBVEVO.Common.Util.EncriptString(pj);
            RunRequest(Actions.SaveProcedure, dataModel);
        }

        public void SaveShortlivedLicenseInfo(shortlived_license_info info)
        {
            var ij = JsonFunctions.WriteToString(info);
            var dataModel = OBVEVO.Common.Util.EncriptString(ij);
            RunRequest(Actions.SaveShortlivedLicenseInfo, dataModel);
        }
        
        public string SendBlockingCode(string AccountType, string AccountLogin)
        {
            var dataModel = string.Empty;
            // The comparison is exact and case-sensitive, so any AccountType other than "phone",
            // including "Phone" or null, is sent as an email.
            if (AccountType == "phone")
                dataModel = CreateBaseLicenseRequest().WithPhone(AccountLogin).Encrypt();
            else
                dataModel = CreateBaseLicenseRequest().WithEmail(AccountLogin).Encrypt();
            return RunRequest(Actions.SendBlockingCode, dataModel);
        }
        /// <summary>
        /// Takes the login before the type, the reverse of SendBlockingCode's parameter order.
        /// Mixing the two up silently sends the request as an email.
        /// </summary>
        public string VerifyBlockingCode(string AccountLogin, string AccountType, string Code)
        {
            var dataModel = string.Empty;
            if (AccountType == "phone")
                dataModel = CreateBaseLicenseRequest().WithPhone(AccountLogin).WithCode(Code).Encrypt();
            else
                dataModel = CreateBaseLicenseRequest().WithEmail(AccountLogin).WithCode(Code).Encrypt();

            return RunRequest(Actions.VerifyBlockingCode, dataModel);
        }
        public string TransferWorkplace(string Code)
        {
            var dataModel = CreateBaseLicenseRequest().WithCode(Code).Encrypt();
            return RunRequest(Actions.TransferWorkplace, dataModel);
        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first mismatch: PC name, processor ID, drive
        /// ID, edition, then age. The hex code in each log message tells which check failed.
        /// </summary>
        public bool IsValidLicenseFromFile(license_unpacked license, DateTime date_recording, int hoursActiveLicenseFile, string edition)
        {
            // проверяем соответствие параметров во временной лицензии
            if (_pcname != license.pcname)
            {
                LOG.Error("Ошибка валидации временной лицензии: Не соответствуют параметры (0x01).");
                return false;
            }
            else if (_processor_id != license.processor_id)
            {
                LOG.Error("Ошибка валидации временной лицензии: Не соответствуют параметры (0x02).");
                return false;
            }
            else if (_unique_drive_id != license.unique_drive_id)
            {
                LOG.Error("Ошибка валидации временной лицензии: Не соответствуют параметры (0x03).");
                return false;
            }
            else if (edition != license.edition)
            {
                LOG.Error("Ошибка валидации временной лицензии: Не соответствуют параметры (0x04).");
                return false;
            }
            else if (Convert.ToInt32((DateTime.Now - date_recording).TotalHours) >= hoursActiveLicenseFile)
            {
                LOG.Error("Ошибка валидации временной лицензии: Срок действия истек");
                return false;
            }
            return true;
        }

        public static DateTime GetCurrentDate()
        {
            // Asks the server for its current date and does not use the local clock. The reply is
            // a signed envelope decoded like a license.
            var strResult = RunRequest(Actions.GetCurrentDate);
            var license_envelope = JsonFunctions.ReadFromString<license_envelope>(strResult);
            // Double quotes are removed from the decrypted text before DateTime.Parse, which then
            // reads it using the current culture.
            var current_date = DateTime.Parse(DecryptLicenseGARTARO(license_envelope.license, license_envelope.license_signature).Replace("\"", ""));

            return current_date;
        }
        /// <summary>
        /// Returns one of three results: the decrypted text when its signature verifies, "[]" when
        /// the signature fails or when the decrypted text is itself "[]" (which skips the signature
        /// check), or null when decoding, decryption or verification throws.
        /// </summary>
        public static string DecryptLicenseGARTARO(string licenseEncode, string licenseSignature)
        {
            var licenseStr = string.Empty;
            string licenseChecked;

            // The key and IV are the UTF-8 bytes of fixed literals. The same pair decrypts every
            // server envelope.
            var cipher_key = System.Text.Encoding.UTF8.GetBytes("CIPHER_KEY_PLACEHOLDER_32_BYTES_");
            var cipher_iv = System.Text.Encoding.UTF8.GetBytes("IV_PLACEHOLDER16");
            try
            {
                byte[] cipherText = Convert.FromBase64String(licenseEncode);

                using (var rj = new AesCryptoServiceProvider())
                {
                    rj.Padding = PaddingMode.PKCS7;
                    rj.Mode = CipherMode.CBC;

                    // Encode creates its own AES instance, so the padding and mode set on rj above
                    // do not reach the decryption.
                    licenseChecked = Encode(cipherText, cipher_key, cipher_iv);
                    licenseStr = licenseChecked;
                }

                if (licenseChecked == "[]")
                {
                    return licenseChecked;
                }

                var licenseParsed = licenseStr;

                // проверяем ЦП
                bool isValidSIgnature = GetPublicKeyAndValidateSignature(licenseParsed, licenseSignature);
                if (!isValidSIgnature)
                {
                    LOG.Error("Ошибка при проверке ЦП");
                }
                return isValidSIgnature ? licenseParsed : "[]";

            }
            catch (Exception ex)
            {
                LOG.ErrorFormat("Cервер лицензий: ошибка при расшифровке лицензии, {0}", ex.Message);
            }
            return null;
        }

        /// <summary>
        /// Despite its name, this decrypts: it runs cipherText through an AES decryptor with the
        /// given key and IV and reads the plaintext as a string. Empty or null input throws
        /// ArgumentNullException, which DecryptLicenseGARTARO catches and turns into null.
        /// </summary>
        private static string Encode(byte[] cipherText, byte[] Key, byte[] IV)
        {
            if (cipherText == null || cipherText.Length == 0) throw new ArgumentNullException("cipherText");
            if (Key == null || Key.Length == 0) throw new ArgumentNullException("Key");
            if (IV == null || IV.Length == 0) throw new ArgumentNullException("IV");

            string plaintext = null;

            using (var aesAlg = new AesCryptoServiceProvider())
            {
                aesAlg.Key = Key;
                aesAlg.IV = IV;

                ICryptoTransform decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV);
                using (var msDecrypt = new MemoryStream(cipherText))
                {
                    using (var csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (var srDecrypt = new StreamReader(csDecrypt))
                            plaintext = srDecrypt.ReadToEnd();
                    }
                }
            }
            return plaintext;
        }


        /// <summary>
        /// Проверка цифровой подписи.
        /// </summary>
        /// <param name="plainText">Расшифрованный текст.</param>
        /// <param name="signature">Цифровая подпись.</param>
        /// <returns>True - если цифровая подпись совпала. False - в противном случае.</returns>
        private static bool GetPublicKeyAndValidateSignature(string plainText, string signature)
        {
            // These are the raw UTF-8 bytes of the plaintext. VerifyData hashes them itself.
            byte[] Hashed_plainText = Encoding.UTF8.GetBytes(plainText);
            byte[] Signed_Hashed_plainText = Convert.FromBase64String(signature);

            // загружаем ключ для валидации
            Assembly assembly = Assembly.GetExecutingAssembly();
            // Starts from a default resource name and switches to the first manifest resource
            // whose name contains "public.pem", so the key can still be found if the default
            // namespace prefix differs.
            string resourceName = "GARTARO.ServerLicense.public.pem";
            foreach (string str in assembly.GetManifestResourceNames())
            {
                if (str.Contains("public.pem"))
                {
                    resourceName = str;
                    break;
                }
            }
            string PublicKeyString = string.Empty;
            using (Stream resourceStream = assembly.GetManifestResourceStream(resourceName))
            using (StreamReader reader = new StreamReader(resourceStream))
            {
                PublicKeyString = reader.ReadToEnd();
            }

            var publicKey = PemPublicKeyReader.FromPem(PublicKeyString);
            // SHA-1 is passed as its OID, so the signature must be over a SHA-1 digest of the
            // plaintext.
            var sha1 = CryptoConfig.MapNameToOID("SHA1");
            var isValid = publicKey.VerifyData(Hashed_plainText, sha1, Signed_Hashed_plainText);

            return isValid;
        }


        /// <summary>
        /// Takes the first interface that is up and has a non-empty address, in the order
        /// GetAllNetworkInterfaces returns them. It returns "" if there is none or if enumeration
        /// throws.
        /// </summary>
        private static string mac_adress()
        {
            var MAC = "";

            try
            {
                foreach (NetworkInterface n in NetworkInterface.GetAllNetworkInterfaces())
                {
                    if (n.OperationalStatus == OperationalStatus.Up)
                    {
                        var mac = n.GetPhysicalAddress().ToString();
                        if (mac != string.Empty)
                        {
                            MAC += mac;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LOG.ErrorFormat("Ошибка при получении физ. адреса:{0}", ex.Message);
            }

            return MAC;
        }

        /// <summary>
        /// Collects up to 15 distinct non-empty physical addresses from every interface, whatever
        /// its status. They are joined with ";" and the trailing separator is cut, so two adapters
        /// give "A1;B2" and none gives "".
        /// </summary>
        private static string all_mac_addreses()
        {
            var list = new List<string>();
            var macsStr = string.Empty;
            int numberOfMacAdreses = 15;

            try
            {
                foreach (NetworkInterface n in NetworkInterface.GetAllNetworkInterfaces())
                {
                    var mac = n.GetPhysicalAddress().ToString();
                    if (mac != string.Empty && !list.Contains(mac))
                    {
                        list.Add(mac);
                        if (list.Count >= numberOfMacAdreses)
                            break;
                    }
                }
                foreach (var mac in list)
                {
                    macsStr += mac + ";";
                }
            }
            catch (Exception ex)
            {
                LOG.ErrorFormat("Ошибка при получении физ. адресов:{0}", ex.Message);
            }
            return macsStr.Length > 0 ? macsStr.Substring(0, macsStr.Length - 1) : macsStr;
        }

        //Получаем ссылку на тестовый файл
        public static string FileRetrievalService(string DeptorINN, string DeptorOGRN, string DeptorSNILS, string FileName)
        {
            return Util.ExecuteWebRequestTestFile(string.Format("?action=fileRetrievalService&DeptorINN={0}&DeptorOGRN={1}&DeptorSnils={2}", DeptorINN, DeptorOGRN, DeptorSNILS), FileName);
        }


        /// <summary>
        /// Queries WMI Win32_Processor and uses the ProcessorId of the first processor returned.
        /// Any exception, including a processor without that property, yields the literal "empty",
        /// which then also feeds into get_drive.
        /// </summary>
        private static string processor_id()
        {
            string processorId = "";

            try
            {
                Dictionary<string, string> hardInfo = new Dictionary<string, string>();
                ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_Processor");
                foreach (ManagementObject share in searcher.Get())
                {
                    hardInfo.Add("ProcessorId", share["ProcessorId"].ToString());

                    if (hardInfo.ContainsKey("ProcessorId") && hardInfo["ProcessorId"] != string.Empty)
                        break;
                }
                processorId = hardInfo["ProcessorId"];

            }
            catch (Exception ex)
            {
                LOG.ErrorFormat("Ошибка при получении параметров: {0}", ex.Message);

                return "empty";
            }

            return processorId;
        }

        /// <summary>
        /// Every diagnostic section is gathered before anything is sent. The file-manager info uses
        /// the directory that holds db_path.
        /// </summary>
        public void SendDiagnosticInfo(string db_path, string backup_create_date)
        {
            var full_info = new full_info()
            {
                processor = Diagnostic.Processor.GetInfo(),
                physical_memory = Diagnostic.PhysicalMemory.GetInfo(),
                OS = Diagnostic.OS.GetInfo(),
                hard_drive = Diagnostic.HardDrive.GetInfo(),
                bd_info = Diagnostic.DatabaseInfo.GetInfo(db_path, backup_create_date),
                fm_info = Diagnostic.FileManagerInfo.GetInfo(new FileInfo(db_path).Directory.ToString()),
                monitors = Diagnostic.Monitors.GetInfo()
            };
            var js_full = JsonFunctions.WriteToString(full_info);
            var dataModel = CreateBaseLicenseRequest().WithDiagnosticInfo(js_full).Encrypt();
            RunRequest(Actions.SaveDiagnosticInfo, dataModel);
            // Set only after RunRequest returns, so the flag stays false if building or sending
            // the data throws.
            diagnosticInfoIsSend = true;
        }
        private static license_params _licenseParams;
        /// <summary>
        /// Loads on first access and then caches for the life of the process. Because
        /// UseOldRegMethod reads it during type initialization, that first access happens as soon
        /// as the class is used.
        /// </summary>
        public static license_params licenseParams
        {
            get
            {
                if (_licenseParams == null)
                {
                    _licenseParams = GetLicenseParams();
                }
                return _licenseParams;
            }
        }
        public static bool UseOldRegMethod = licenseParams.useIronKey; // использовать регистрацию через железный ключ
        public static bool diagnosticInfoIsSend = false;
        /// <summary>
        /// If the fetch, envelope parsing or decryption throws, it falls back to a 340-hour
        /// file-license window with both file licenses and the hardware key turned off.
        /// </summary>
        private static license_params GetLicenseParams()
        {
            license_params lp = new license_params();
            try
            {
                var licensePMParams = RunRequest(Actions.GetLicenseParams);
                var license_envelopePM = JsonFunctions.ReadFromString<license_envelope>(licensePMParams);
                lp = JsonFunctions.ReadFromString<license_params>(DecryptLicenseGARTARO(license_envelopePM.license, license_envelopePM.license_signature));
            }
            catch (Exception)
            {
                lp.hoursActiveLicenseFile = 340;
                lp.useLicenseFromFile = false;
                lp.useIronKey = false;
            }
            return lp;
        }


        /// <summary>
        /// Returns processor-derived text combined with the volume serial of the given drive, or of
        /// the first ready drive when no letter is passed. Any failure yields an empty string.
        /// </summary>
        private static string get_drive(string letter = "")
        {
            var drive_info = string.Empty;

            try
            {
                // если буква не передана, получаем ее по-умолчанию
                if (letter == string.Empty)
                {
                    DriveInfo[] allDrives = DriveInfo.GetDrives();

                    foreach (DriveInfo d in allDrives)
                    {
                        if (d.IsReady == true)
                        {
                            // A root such as "C:\" is stored here and trimmed to "C" below, so the
                            // WMI device id becomes "C:".
                            letter = d.RootDirectory.ToString();
                            break;
                        }
                    }
                }

                //Конвертация буквы диска вида С:\
                if (letter.EndsWith(":\\"))
                    letter = letter.Substring(0, letter.Length - 2);


                ManagementObject disk = new ManagementObject("win32_logicaldisk.deviceid=\"" + letter + ":\"");
                disk.Get();

                string volumeSerial = disk["VolumeSerialNumber"].ToString();
                disk.Dispose();

                var processorId = _processor_id;
                // Shuffles processor ID slices around the volume serial. For processor ID
                // "ABCDEFGHIJKLMNOP" and serial "1234" the result is "NOP"+"BCDE"+"1234"+"EFGH".
                // Shorter IDs, such as the "empty" fallback, just get the serial appended.
                if (processorId.Length >= 13)
                    drive_info = processorId.Substring(13) + processorId.Substring(1, 4) + volumeSerial + processorId.Substring(4, 4);
                else
                    drive_info = processorId + volumeSerial;
            }
            catch (Exception)
            {
            }

            return drive_info;
        }

    }
}
