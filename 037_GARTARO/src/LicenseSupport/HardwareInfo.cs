/*
 * Reads identifiers of the current machine: network adapter physical addresses, a processor value
 * via WMI, a volume-derived drive id and the machine name. Each method queries the system afresh
 * and keeps no cached state. Any failure, except in GetMachineName, is rethrown as
 * ApplicationException with the cause inside.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;

namespace LicenseSupport
{
    class HardwareInfo
    {
        /// <summary>
        /// Получить уникальный ID оборудования
        /// </summary>
        /// <returns></returns>
        public static string GetPrimaryMacAddress()
        {
            // The result starts from a string table value. The first non-empty address of an
            // interface that is Up is appended; if none qualifies, only the starting value is
            // returned.
            string result = StringTables.StringTable.GetString11();

            try
            {
                NetworkInterface[] interfaces = NetworkInterface.GetAllNetworkInterfaces();
                foreach (NetworkInterface ni in interfaces)
                {
                    if (ni.OperationalStatus == OperationalStatus.Up)
                    {
                        string rnt = ni.GetPhysicalAddress().ToString();
                        if (rnt != string.Empty)
                        {
                            result += rnt;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString12(), ex);
            }

            return result;
        }

        public static List<string> GetMacAddresses()
        {
            List<string> result = new List<string>();

            // Caps the list at 15 distinct addresses, collected in enumeration order from every
            // interface regardless of its status.
            int count = 15;
            try
            {
                NetworkInterface[] interfaces = NetworkInterface.GetAllNetworkInterfaces();
                foreach (NetworkInterface ni in interfaces)
                {
                    // PhysicalAddress.ToString yields hex digits without separators, the form
                    // licensed MAC entries must use to match.
                    string temp = ni.GetPhysicalAddress().ToString();
                    if (temp != string.Empty)
                    {
                        if (!result.Contains(temp))
                        {
                            result.Add(temp);
                            if (result.Count >= count)
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString13(), ex);
            }

            return result;
        }

        public static string GetProcessorId()
        {
            string processorId = string.Empty;
            try
            {
                Dictionary<string, string> temp = new Dictionary<string, string>();
                ManagementObjectSearcher searcher = new ManagementObjectSearcher(StringTables.StringTable.GetString14(), StringTables.StringTable.GetString15());
                // The loop stops at the first object whose value is non-empty. If the query
                // returns nothing, the lookup after the loop throws and is wrapped.
                foreach (ManagementObject wmi in searcher.Get())
                {
                    temp.Add(StringTables.StringTable.GetString16(), wmi[StringTables.StringTable.GetString16()].ToString());

                    //Break after the first one
                    if (temp.ContainsKey(StringTables.StringTable.GetString16()) && temp[StringTables.StringTable.GetString16()] != string.Empty)
                    {
                        break;
                    }
                }

                processorId = temp[StringTables.StringTable.GetString16()];
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString17(), ex);
            }

            return processorId;
        }

        public static string BuildDriveId(string seed, string driveId)
        {
            string prepared = string.Empty;
            try
            {
                // When the name ends with the string table suffix, its last two characters are
                // dropped before the WMI object path is built.
                if (driveId.EndsWith(StringTables.StringTable.GetString18()))
                {
                    driveId = driveId.Substring(0, driveId.Length - 2);
                }

                ManagementObject partition = new ManagementObject(StringTables.StringTable.GetString19() + driveId + StringTables.StringTable.GetString20());
                partition.Get();
                var volumeSerial = partition[StringTables.StringTable.GetString21()].ToString();
                partition.Dispose();

                string seedText = seed;
                // With a seed of 13 or more characters, parts of the seed surround the serial:
                // seed "ABCDEFGHIJKLMNOP" gives "NOP" + "BCDE" + serial + "EFGH". Shorter seeds
                // are simply prefixed.
                if (seedText.Length >= 13)
                {
                    prepared = seedText.Substring(13) + seedText.Substring(1, 4) + volumeSerial + seedText.Substring(4, 4);
                }
                else
                {
                    prepared = seedText + volumeSerial;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTables.StringTable.GetString22(), ex);
            }

            return prepared;
        }

        public static string GetMachineName()
        {
            return Environment.MachineName;
        }
    }
}
