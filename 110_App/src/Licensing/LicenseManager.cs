using AmaCore;
using App.Resources;
using DebtorProcedures;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Management;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;

namespace Licensing
{
    public class LicenseManager
    {
        static ILog log = LogManager.GetLogger(typeof(LicenseManager));

        public static readonly string BaseUrl = AppConfig.k().b();
        private string _domen;

        private string _HostName = Environment.MachineName;
        #region Сериализованные переменные
        private string _tempFile;
        private string _sha;
        private bool _isDS = false;

        private static string _netWorkInterface1;        //сетевая карта
        private static string _netWorkInterface2;        //Сетевая карта по всем интерфейсам
        private static string _cpuInfo;                  //Серийный номер жесткого диска
        private static string _serialHDD;                //Ключ логического диска
        private string reaSigId;

        private List<ClaimBatch> feCountries;
        private string uid;
        #endregion Сериализованные переменные

        public static bool isValid;
        public static bool isReported;

        private static RetryPolicy m_licenseInfo;

        static LicenseManager()
        {
            _netWorkInterface1 = GetFirstMacAddress();
            _netWorkInterface2 = GetAllMacAddresses();
            _cpuInfo = GetDiskSerial();
            _serialHDD = GetVolumeKey(string.Empty);
            isValid = GetLicenseInfo().IsEnabled;
            isReported = false;
        }

        public static RetryPolicy GetLicenseInfo()
        {
            if (m_licenseInfo == null)
                m_licenseInfo = LoadLicenseInfo();
            return m_licenseInfo;
        }

        public LicenseManager() { }

        /// <summary>
        /// Формирует начальный объект класса, данные которого передаются на сервер в каждом запросе.
        /// </summary>
        /// <param name="clientName"></param>
        /// <param name="fileNameOrDirectory"></param>
        /// <param name="reaSigId"></param>
        public LicenseManager(string clientName, string fileNameOrDirectory, string reaSigId = null)
        {
            _domen = clientName;
            _tempFile = fileNameOrDirectory;
            this.reaSigId = reaSigId;
        }

        // "сериализованные" переменные так же находятся в объекте m_dto
        private ItemRecord m_dto()
        {
            var result = RequestExtensions.OrEmpty(new ItemRecord()
            {
                Note = _domen,
                Reference = _tempFile,
                Tag = _sha,
                Subtitle = _HostName,
                Summary = _netWorkInterface1,
                Description = _netWorkInterface2,
                Category = _cpuInfo,
                Title = reaSigId,
                Channel = _serialHDD,
                IsArchived = _isDS,
                Items = feCountries,
                Location = uid
            });

            return result;
        }

        private static string SendRequest(string name, string data = "")
        {
            string url = string.Format(StringTable.BMd(), name);
            string mksid = string.Format(StringTable.BME(), data);

            if (string.IsNullOrEmpty(data.Trim()))
                return HttpHelper.Download(url);

            return HttpHelper.Upload(url, mksid);
        }

        public void SetClientVersion(string sha, bool isDS = false)
        {
            _sha = sha;
            _isDS = isDS;
        }

        public void SetModules(List<ClaimBatch> countries)
        {
            feCountries = countries;
        }

        public string ValidateLicense()
        {
            string encryptData = m_dto().Serialize();

            return SendRequest(ResourceKeys.ValidateKey, encryptData);
        }

        public string ActivateLicense(string packageId, string temp = "", string rowNumbers = "", string syncID = "")
        {
            uid = packageId;

            string f = m_dto().WithE(temp).WithF(rowNumbers).WithG(syncID).Serialize();

            return SendRequest(ResourceKeys.ActivateKey, f);
        }

        public string DeactivateLicense(string message)
        {
            string encryptData = m_dto().WithE(message).Serialize();

            return SendRequest(ResourceKeys.DeactivateKey, encryptData);
        }

        public string CheckStatus(string value)
        {
            string encryptData = m_dto().WithF(value).Serialize();

            return SendRequest(ResourceKeys.CheckKey, encryptData);
        }

        public string RefreshLicense(string value)
        {
            string encryptData = m_dto().WithF(value).Serialize();

            return SendRequest(ResourceKeys.RefreshKey, encryptData);
        }

        public string RegisterLicense(string first, string second)
        {
            string encryptData = m_dto().WithF(first).WithSecondF(second).Serialize();

            return SendRequest(ResourceKeys.RegisterKey, encryptData);
        }

        public string GetStatus()
        {
            string encryptData = m_dto().Serialize();

            return SendRequest(ResourceKeys.StatusKey, encryptData);
        }

        public string UpdateLicense(string first, string second)
        {
            string encryptData = m_dto().WithE(first).WithSecondF(second).Serialize();

            return SendRequest(ResourceKeys.UpdateKey, encryptData);
        }

        public string QueryLicense(string first, string second)
        {
            string encryptData = m_dto().WithF(first).WithSecondF(second).Serialize();

            return SendRequest(ResourceKeys.QueryKey, encryptData);
        }

        public string RequestTrial()
        {
            return SendRequest(ResourceKeys.TrialKey, string.Empty);
        }

        public string ReportUsage()
        {
            string encryptData = m_dto().Serialize();

            return SendRequest(ResourceKeys.ReportKey, encryptData);
        }

        public string LoadProfile(string value)
        {
            string encryptData = m_dto().WithI(value).Serialize();

            return SendRequest(ResourceKeys.ProfileKey, encryptData);
        }

        public string FetchLicense()
        {
            string encryptData = m_dto().Serialize();

            return SendRequest(ResourceKeys.LicenseKey, encryptData);
        }

        public string SendHeartbeat()
        {
            return SendRequest(ResourceKeys.HeartbeatKey, string.Empty);
        }

        public string GetProductInfo()
        {
            return SendRequest(ResourceKeys.ProductKey, string.Empty);
        }

        public void SetClientInfo(ClaimRecord info)
        {
            string encryptData = CommonHelpers.EncryptText(JsonHelper.Serialize<ClaimRecord>(info));
            SendRequest(ResourceKeys.ClientInfoKey, encryptData);
        }

        public void SetSessionInfo(ProcedureExport info)
        {
            string encryptData = CommonHelpers.EncryptText(JsonHelper.Serialize<ProcedureExport>(info));
            SendRequest(ResourceKeys.SessionKey, encryptData);
        }

        public string SubmitLicense(string mode, string value)
        {
            string encryptData = string.Empty;
            if (mode == StringTable.aiR())
                encryptData = m_dto().WithF(value).Serialize();
            else
                encryptData = m_dto().WithE(value).Serialize();

            return SendRequest(ResourceKeys.SubmitKey, encryptData);
        }

        public string UploadLicense(string value, string mode, string extra)
        {
            string encryptData = string.Empty;
            if (mode == StringTable.aiR())
                encryptData = m_dto().WithF(value).WithSecondF(extra).Serialize();
            else
                encryptData = m_dto().WithE(value).WithSecondF(extra).Serialize();

            return SendRequest(ResourceKeys.UploadKey, encryptData);
        }

        public string ReleaseLicense(string value)
        {
            string encryptData = m_dto().WithSecondF(value).Serialize();

            return SendRequest(ResourceKeys.ReleaseKey, encryptData);
        }

        #region Underline Methods

        /// <summary>
        /// Проверка ключа по привязке к компьютеру и по времени жизни.
        /// </summary>
        /// <param name="k"></param>
        /// <param name="t"></param>
        /// <param name="a"></param>
        /// <param name="c"></param>
        /// <returns></returns>
        public bool ValidateToken(ProcedureRecord k, DateTime t, int a, string c)
        {
            #region имя машины проверка
            if (_HostName != k.ProcedureGuid)
            {
                log.Error("AES-ключ некорректный. Ключ сформирован для другого компьютера.");
                return false;
            }
            #endregion имя машины проверка

            if (_cpuInfo != k.Reference)
            {
                log.Error("AES-ключ некорректный. Ключ сформирован для другого Wi-Fi интерфейса.");
                return false;
            }

            if (_serialHDD != k.Description)
            {
                log.Error("AES-ключ некорректный. Ключ сформирован для другого жесткого диска");
                return false;
            }

            if (c != k.CaseNumber)
            {
                log.Error("AES-ключ некорректный. Свойство +A+ - в фин. доп. символ");
                return false;
            }

            var astt = Convert.ToInt32((DateTime.Now - t).TotalHours);
            if (astt >= a)
            {
                log.Error("AES-ключ некорректный. Просроченное время.");
                return false;
            }

            return true;
        }

        public static DateTime GetServerTime()
        {
            var aesKey = JsonHelper.Deserialize<Address2>(SendRequest(ResourceKeys.EncryptedLicenseKey, string.Empty));
            return DateTime.Parse(DecryptPayload(aesKey.Line1, aesKey.Line2).Replace(".", string.Empty));
        }

        /// <summary>
        /// Расшифровка AES-ключа
        /// </summary>
        /// <param name="textBase64"></param>
        /// <param name="textBase64Key"></param>
        /// <returns></returns>
        public static string DecryptPayload(string textBase64, string textBase64Key)
        {
            string result = string.Empty;
            byte[] _sharedAndPrivatePiece = Encoding.UTF8.GetBytes("AES_KEY_16_BYTES");
            byte[] iv = Encoding.UTF8.GetBytes("AES_IV__16_BYTES");
            byte[] cipherBytes;
            try
            {
                cipherBytes = Convert.FromBase64String(textBase64);

                using (var sendAndPrivatePeace = new AesCryptoServiceProvider())
                {
                    sendAndPrivatePeace.Padding = PaddingMode.PKCS7;
                    sendAndPrivatePeace.Mode = CipherMode.CBC;

                    string y = DecryptStringFromBytes_Aes(cipherBytes, _sharedAndPrivatePiece, iv);
                    result = y;
                    if (y == "none")
                    {
                        return y;
                    }

                    string checkCertificate = result;
                    bool ok = VerifySignature(checkCertificate, textBase64Key);
                    if (!ok)
                    {
                        log.Error("Ошибка проверки при получении срока действия авторизации.");
                        return "none";
                    }

                    return ok ? checkCertificate : "none";
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка расшифровки при получении срока действия авторизации. Информация об ошибке: {0}", ex.Message);
                return null;
            }
        }

        static string DecryptStringFromBytes_Aes(byte[] cipherText, byte[] Key, byte[] IV)
        {
            if (cipherText == null || cipherText.Length <= 0)
                throw new ArgumentNullException("cipherText");
            if (Key == null || Key.Length <= 0)
                throw new ArgumentNullException("_sharedAndPrivatePiece");
            if (IV == null || IV.Length <= 0)
                throw new ArgumentNullException(StringTable.CachedString970());

            string plaintext = null;

            using (AesCryptoServiceProvider aesAlg = new AesCryptoServiceProvider())
            {
                aesAlg.Key = Key;
                aesAlg.IV = IV;
                ICryptoTransform decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV);

                using (MemoryStream msDecrypt = new MemoryStream(cipherText))
                {
                    using (CryptoStream csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (StreamReader srDecrypt = new StreamReader(csDecrypt))
                        {
                            plaintext = srDecrypt.ReadToEnd();
                        }
                    }
                }
            }

            return plaintext;
        }

        /// <summary>
        /// Проверяет валидность данных
        /// </summary>
        /// <param name="data"></param>
        /// <param name="sign"></param>
        /// <returns></returns>
        static bool VerifySignature(string data, string sign)
        {
            byte[] temp = Encoding.UTF8.GetBytes(data);

            byte[] signedData = Convert.FromBase64String(sign);

            var assembly = Assembly.GetExecutingAssembly();

            string resourceName = "ERROR CERTIFICATE NOT FOUND";
            foreach (var a in assembly.GetManifestResourceNames())
            {
                if (a.Contains("public.der"))
                {
                    resourceName = a;
                    break;
                }
            }

            string key = string.Empty;
            using (Stream stream = assembly.GetManifestResourceStream(resourceName))
            using (StreamReader reader = new StreamReader(stream))
            {
                key = reader.ReadToEnd();
            }

            RSACryptoServiceProvider publicRSAProvider = RsaKeyLoader.LoadPublicKey(key);

            var sha256Oid = CryptoConfig.MapNameToOID("SHA256");

            return publicRSAProvider.VerifyData(temp, sha256Oid, signedData);
        }

        /// <summary>
        /// Номер сетевой карты
        /// </summary>
        static string GetFirstMacAddress()
        {
            string result = String.Empty;
            try
            {
                NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();

                foreach (NetworkInterface adapter in nics)
                {
                    if (adapter.OperationalStatus == OperationalStatus.Up)
                    {
                        string mac = adapter.GetPhysicalAddress().ToString();
                        if (mac != string.Empty)
                        {
                            result += mac;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении номера сетевой карты: {0}", ex.Message);
            }

            return result;
        }

        /// <summary>
        /// Возвращает список номеров сетевых интерфейсов (не более 15)
        /// </summary>
        /// <returns></returns>
        static string GetAllMacAddresses()
        {
            List<string> macs = new List<string>();
            string result = string.Empty;
            int max_count = 15;

            try
            {
                NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();

                foreach (NetworkInterface adapter in nics)
                {
                    string mac = adapter.GetPhysicalAddress().ToString();
                    if (mac != string.Empty && !macs.Contains(mac))
                    {
                        macs.Add(mac);
                        if (macs.Count >= max_count)
                            break;
                    }
                }

                foreach (string mac in macs)
                {
                    result += mac + ",";
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении MAC-адрессов. Ошибка {0}", ex.Message);
            }

            if (result.Length > 0)
            {
                return result.Substring(0, result.Length - 1);
            }
            else
            {
                return result;
            }
        }

        public static string UploadSignedFile(string first, string second, string third, string localFile)
        {
            return HttpHelper.UploadFile(string.Format("{0}\t{1}\t{2}", first, second, third), localFile);
        }

        /// <summary>
        /// Получение серийного номера жесткого диска
        /// </summary>
        static string GetDiskSerial()
        {
            string result = string.Empty;
            try
            {
                Dictionary<string, string> dicHDDInfo = new Dictionary<string, string>(); //создаем словарь
                ManagementObjectSearcher searcher = new ManagementObjectSearcher(StringTable.BMN(), "SELECT * FROM Win32_DiskDrive"); //создаем WMI запрос

                foreach (ManagementObject hdd in searcher.Get())
                {
                    dicHDDInfo.Add("SerialNumber", hdd["SerialNumber"].ToString());
                    if (dicHDDInfo.ContainsKey("SerialNumber") && dicHDDInfo["SerialNumber"] != string.Empty)
                        break;
                }

                result = dicHDDInfo["SerialNumber"];
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении серийного номера жесткого диска. Ошибка {0}", ex.Message);
                return "#error_while_get_SerialNumber#";
            }

            return result;
        }

        public void ReportLicenseFile(string pathfile, string sha)
        {
            string ff = JsonHelper.Serialize<SystemReport>(new SystemReport()
            {
                Board = BoardReader.ReadBoardInfo(),
                Memory = MemoryReader.ReadMemory(),
                OperatingSystem = OperatingSystemReader.ReadOperatingSystem(),
                Device = DeviceReader.ReadDevices(),
                File = FileReader.ReadFileDetails(pathfile, sha),
                Network = DirectoryInfoProvider.A(new FileInfo(pathfile).Directory.ToString()),
                Display = DisplayReader.ReadDisplays()
            });
            string dtoStr = m_dto().WithH(ff).Serialize();

            SendRequest(ResourceKeys.LogKey, dtoStr);
            isReported = true;
        }

        static RetryPolicy LoadLicenseInfo()
        {
            var info = new RetryPolicy();
            try
            {
                var response = JsonHelper.Deserialize<Address2>(SendRequest(ResourceKeys.SettingsKey, string.Empty));
                info = JsonHelper.Deserialize<RetryPolicy>(DecryptPayload(response.Line1, response.Line2));
            }
            catch (Exception)
            {
                info.RetryCount = 340;
                info.IsActive = false;
                info.IsEnabled = false;
            }

            return info;
        }

        /// <summary>
        /// Ключ логического диска
        /// </summary>
        /// <returns></returns>
        static string GetVolumeKey(string driveName = "")
        {
            string key = string.Empty;

            try
            {
                if (driveName == string.Empty)
                {
                    DriveInfo[] drives = DriveInfo.GetDrives();
                    foreach (DriveInfo drive in drives)
                    {
                        if (drive.IsReady)
                        {
                            driveName = drive.RootDirectory.ToString();
                            break;
                        }
                    }
                }

                if (driveName.EndsWith(@":\"))
                {
                    driveName = driveName.Substring(0, driveName.Length - 2);
                }

                ManagementObject disk = new ManagementObject("win32_logicaldisk.deviceid=\"" + driveName + ":\"");
                disk.Get();

                string presumableSerialNumber = disk["VolumeSerialNumber"].ToString();

                disk.Dispose();
                var pass = _cpuInfo;

                if (pass.Length >= 13)
                {
                    key = pass.Substring(13) + pass.Substring(1, 4) + presumableSerialNumber + pass.Substring(4, 4);
                }
                else
                {
                    key = pass + presumableSerialNumber;
                }
            }
            catch (Exception)
            {
                // ignored
            }
            return key;
        }

        #endregion Underline Methods
    }
}
