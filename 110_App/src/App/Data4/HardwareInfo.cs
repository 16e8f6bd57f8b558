using System.Management;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Data4
{
    /// <summary>
    /// Machine-identification values read through WMI, or supplied from stored values by the second
    /// constructor.
    /// </summary>
    internal class HardwareInfo
    {
        public HardwareInfo(int option)
        {
            this.cpuName = string.Empty;
            this.cpuManufacturer = string.Empty;
            this.serialNumber = string.Empty;
            this.boardManufacturer = string.Empty;
            this.boardProduct = string.Empty;
            this.biosVersion = string.Empty;
            this.biosSerial = string.Empty;
            ManagementObjectSearcher managementObjectSearcher = new ManagementObjectSearcher(StringTable.aVn());
            using (ManagementObjectCollection.ManagementObjectEnumerator enumerator = managementObjectSearcher.Get().GetEnumerator())
            {
                // If the query returns several objects, the last non-null value of each property
                // wins. Fields with no value stay empty, never null.
                while (enumerator.MoveNext())
                {
                    ManagementObject managementObject = (ManagementObject)enumerator.Current;
                    if (managementObject[StringTable.TY()] != null)
                    {
                        this.cpuName = managementObject[StringTable.TY()].ToString();
                    }
                    if (managementObject[StringTable.aVO()] != null)
                    {
                        this.cpuManufacturer = managementObject[StringTable.aVO()].ToString();
                    }
                    if (managementObject[StringTable.aVo()] != null)
                    {
                        this.serialNumber = managementObject[StringTable.aVo()].ToString();
                    }
                    if (managementObject[StringTable.aVP()] != null)
                    {
                        this.boardManufacturer = managementObject[StringTable.aVP()].ToString();
                    }
                    if (managementObject[StringTable.aVp()] != null)
                    {
                        this.boardProduct = managementObject[StringTable.aVp()].ToString();
                    }
                    if (managementObject[StringTable.aVQ()] != null)
                    {
                        this.biosVersion = managementObject[StringTable.aVQ()].ToString();
                    }
                    if (managementObject[StringTable.aVq()] != null)
                    {
                        this.biosSerial = managementObject[StringTable.aVq()].ToString();
                    }
                }
            }
            // Only when option is above 2, an empty or placeholder serial is looked up by a second
            // query. The first usable value found is kept, because the inner check stops later
            // overwrites.
            if (option > 2 && (string.IsNullOrEmpty(this.serialNumber) | Operators.CompareString(this.serialNumber, StringTable.aVR(), false) == 0))
            {
                ManagementObjectSearcher managementObjectSearcher2 = new ManagementObjectSearcher(StringTable.aVr());
                using (ManagementObjectCollection.ManagementObjectEnumerator enumerator2 = managementObjectSearcher2.Get().GetEnumerator())
                {
                    while (enumerator2.MoveNext())
                    {
                        ManagementObject managementObject = (ManagementObject)enumerator2.Current;
                        if (managementObject[StringTable.aVo()] != null && (string.IsNullOrEmpty(this.serialNumber) | Operators.CompareString(this.serialNumber, StringTable.aVR(), false) == 0))
                        {
                            this.serialNumber = managementObject[StringTable.aVo()].ToString();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The parameter names do not match the fields they fill; the assignment order below
        /// decides which getter returns which argument.
        /// </summary>
        public HardwareInfo(string modelName, string serialNumber, string uuid, string manufacturerName, string productID, string serialBaseboard, string serialDESKTOP)
        {
            this.cpuName = string.Empty;
            this.cpuManufacturer = string.Empty;
            this.serialNumber = string.Empty;
            this.boardManufacturer = string.Empty;
            this.boardProduct = string.Empty;
            this.biosVersion = string.Empty;
            this.biosSerial = string.Empty;
            this.cpuName = modelName;
            this.cpuManufacturer = serialNumber;
            this.serialNumber = uuid;
            this.boardManufacturer = manufacturerName;
            this.boardProduct = productID;
            this.biosVersion = serialBaseboard;
            this.biosSerial = serialDESKTOP;
        }

        public string GetCpuName()
        {
            return this.cpuName;
        }

        public string GetCpuManufacturer()
        {
            return this.cpuManufacturer;
        }

        public string GetSerialNumber()
        {
            return this.serialNumber;
        }

        public string GetBoardManufacturer()
        {
            return this.boardManufacturer;
        }

        public string GetBoardProduct()
        {
            return this.boardProduct;
        }

        public string GetBiosVersion()
        {
            return this.biosVersion;
        }

        public string GetBiosSerial()
        {
            return this.biosSerial;
        }

        private string cpuName;
        private string cpuManufacturer;
        private string serialNumber;
        private string boardManufacturer;
        private string boardProduct;
        private string biosVersion;
        private string biosSerial;
    }
}
