/*
 * Collects a workstation description and can serialize it to JSON and encrypt it to Base64. It
 * gathers MAC addresses, drive-based identifiers, processor IDs, machine and user names, and the
 * WMI hardware and OS details. Выяснить_все_параметры runs each probe in its own try block, so a
 * failing probe adds text to problems and the remaining probes still run. Get_Processors must run
 * before GetDrives, because drive entries mix in the first processor ID. When the static has
 * instance is set, its values are copied instead of querying again.
 */
using System;
using System.IO;
using System.Management;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;
using System.Web.Script.Serialization;
using System.Collections.Generic;

namespace gartaro.valvinia
{
    public class Информация_о_рабочем_месте_LORDATEC
    {

        /// <summary>
        /// Private, so JavaScriptSerializer leaves it out of the output; only public fields and
        /// properties are written.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        public string[] macs;
        public string[] drives;
        public string[] processors;
        public string pcname;
        public string username;

        public BIOSInfo BIOS;
        public BaseBoardInfo BaseBoard;
        public OSInfo OperatingSystem;
        public DiskDriveInfo[] DiskDrives;
        public DesktopMonitorInfo[] DesktopMonitors;
        public NetworkAdapterInfo[] NetworkAdapters;

        public string problems;

        static Информация_о_рабочем_месте_LORDATEC has;

        /// <summary>
        /// Appends a message, separating entries with CRLF; the first entry is stored without a
        /// leading separator.
        /// </summary>
        void instant_add_problem(string problem)
        {
            problems = String.IsNullOrEmpty(problems) ? problem : problems + "\r\n" + problem;
        }
        void instant_add_problem(string to, Exception e) { instant_add_problem(String.Format("can not describe {0}: {1}", to, e.ToString())); }

        /// <summary>
        /// Catches anything that escapes the per-probe try blocks, so this entry point never throws
        /// to its caller.
        /// </summary>
        public void По_тихому_выяснить_все_параметры_что_можно()
        {
            try { Выяснить_все_параметры(); } catch (Exception e) { instant_add_problem(e.ToString()); }
        }

        public void Выяснить_все_параметры()
        {
            if (has != null)
            {
                CopyFrom(has);
                return;
            }

            try { macs = Get_Mac_List(); } catch (Exception e) { instant_add_problem("macs", e); }

            try { Get_Processors(); } catch (Exception e) { instant_add_problem("processors", e); }

            try { GetDrives(); } catch (Exception e) { instant_add_problem("drives", e); }

            try { GetPCName(); } catch (Exception e) { instant_add_problem("pcname", e); }

            try { GetUserName(); } catch (Exception e) { instant_add_problem("username", e); }

            try { BIOS = BIOSInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("BIOS", e); }

            try { BaseBoard = BaseBoardInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("BaseBoard", e); }

            try { DiskDrives = DiskDriveInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("DiskDrives", e); }

            try { OperatingSystem = OSInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("OperatingSystem", e); }

            try { DesktopMonitors = DesktopMonitorInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("DesktopMonitors", e); }

            try { NetworkAdapters = NetworkAdapterInfo.Describe_Me(); } catch (Exception e) { instant_add_problem("NetworkAdapters", e); }
        }

        /// <summary>
        /// Copies field references, so the arrays and dictionaries are shared with the source.
        /// problems is not copied.
        /// </summary>
        public void CopyFrom(Информация_о_рабочем_месте_LORDATEC from)
        {
            macs = from.macs;
            drives = from.drives;
            processors = from.processors;
            pcname = from.pcname;
            username = from.username;
            BIOS = from.BIOS;
            BaseBoard = from.BaseBoard;
            DiskDrives = from.DiskDrives;
            OperatingSystem = from.OperatingSystem;
            DesktopMonitors = from.DesktopMonitors;
            NetworkAdapters = from.NetworkAdapters;
        }

        /// <summary>
        /// Lists only interfaces that are up, and skips those with an empty physical address such
        /// as loopback. Each address is hex digits without separators.
        /// </summary>
        private string[] Get_Mac_List()
        {
            List<string> mac_List = new List<string>();
            NetworkInterface[] mass_NetInterfaces = NetworkInterface.GetAllNetworkInterfaces();
            foreach (NetworkInterface n in mass_NetInterfaces)
                if (n != null && n.OperationalStatus == OperationalStatus.Up)
                {
                    string t_MAC = n.GetPhysicalAddress().ToString();
                    if (t_MAC != string.Empty)
                        mac_List.Add(t_MAC.ToString());
                }
            return mac_List.ToArray();
        }

        /// <summary>
        /// For each ready drive, a root such as "C:\" is cut to "C", and the logical disk "C:" is
        /// read from WMI for its VolumeSerialNumber. Drives that are not ready, such as an empty
        /// optical drive, are skipped.
        /// </summary>
        private void GetDrives(string чего = "")
        {
            List<string> ЧИСЛО = new List<string>();
            DriveInfo[] drvs = DriveInfo.GetDrives();
            foreach (DriveInfo d in drvs)
            {
                if (d.IsReady)
                {
                    чего = d.RootDirectory.ToString();
                    if (чего.EndsWith(":\\")) чего = чего.Substring(0, чего.Length - 2);
                    using (ManagementObject disk = new ManagementObject(
                    "win32_logicaldisk.deviceid=\"" + чего + ":\""))
                    {
                        disk.Get();
                        string id_disk = disk["VolumeSerialNumber"].ToString();
                        // With no processor IDs, the entry is the volume serial alone. A CPU ID of
                        // 13 or more characters is rearranged around the serial: for
                        // ABCDEFGHIJKLMNOP and serial 1234ABCD the result is NOP + BCDE + 1234ABCD
                        // + EFGH, giving NOPBCDE1234ABCDEFGH. A shorter ID is simply put in front
                        // of the serial.
                        string id_Cpu = processors == null || processors.Length == 0 ? "" : processors[0];
                        if (id_Cpu.Length >= 13) ЧИСЛО.Add(id_Cpu.Substring(13)
                        + id_Cpu.Substring(1, 4) + id_disk + id_Cpu.Substring(4, 4));
                        else ЧИСЛО.Add(id_Cpu + id_disk);
                    }
                }
            }
            drives = ЧИСЛО.ToArray();
        }

        /// <summary>
        /// Reads ProcessorId from every Win32_Processor instance in root\CIMV2, giving one entry
        /// per processor in the order WMI returns them.
        /// </summary>
        private void Get_Processors()
        {
            using (ManagementObjectSearcher moSearch = new ManagementObjectSearcher(
            "root\\CIMV2", "SELECT * FROM Win32_Processor"))
            {
                List<string> processors_ids = new List<string>();
                foreach (ManagementObject la in moSearch.Get())
                    processors_ids.Add(la["ProcessorId"].ToString());
                processors = processors_ids.ToArray();
            }
        }

        private void GetPCName()
        {
            pcname = System.Environment.MachineName;
        }

        private void GetUserName()
        {
            username = System.Environment.UserName;
        }

        /// <summary>
        /// Serializes the public fields, including problems, to JSON and encodes them as UTF-8. It
        /// then encrypts them with Rijndael using the given key and IV and returns Base64. Closing
        /// the CryptoStream flushes the final padded block before the memory stream is read;
        /// reading earlier would lose that block.
        /// </summary>
        public string Encrypt(string encrypt_Key, string encrypt_IV)
        {
            string data = serializer.Serialize(this);

            byte[] new_data = Encoding.UTF8.GetBytes(data);
            using (MemoryStream ms = new MemoryStream())
            {
                using (Rijndael encryptor = CreateRijndael(encrypt_Key, encrypt_IV))
                {
                    using (CryptoStream cs = new CryptoStream(ms, encryptor.CreateEncryptor(encryptor.Key, encryptor.IV), CryptoStreamMode.Write))
                    {
                        cs.Write(new_data, 0, new_data.Length);
                        cs.Close();
                        return Convert.ToBase64String(ms.ToArray());
                    }
                }
            }
        }
        /// <summary>
        /// The key and IV are used as raw ASCII bytes, so their lengths must suit Rijndael: 16, 24
        /// or 32 key bytes and, with the default 128-bit block, 16 IV bytes, or the setters throw.
        /// Mode and padding stay at the defaults, CBC and PKCS7.
        /// </summary>
        private Rijndael CreateRijndael(string encrypt_Key, string encrypt_IV)
        {
            var rijndaelCipher = Rijndael.Create();
            byte[] pwdBytes = Encoding.ASCII.GetBytes(encrypt_IV);
            byte[] keyBytes = Encoding.ASCII.GetBytes(encrypt_Key);
            rijndaelCipher.Key = keyBytes;
            rijndaelCipher.IV = pwdBytes;
            return rijndaelCipher;
        }
    }
}
