using System;
using System.Management;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Data4
{
    internal class OsInfo
    {
        /// <summary>
        /// The option level controls detail: 0 also keeps the caption, 1 or more cuts the name
        /// after its second '|', 2 or more upper-cases it, and 3 or more skips the install date,
        /// UUID and edition.
        /// </summary>
        public OsInfo(int option)
        {
            this.caption = string.Empty;
            this.manufacturer = string.Empty;
            this.uuid = string.Empty;
            this.deviceId = string.Empty;
            this.edition = string.Empty;
            foreach (ManagementObject managementObject in new ManagementObjectSearcher(StringTable.Tx()).Get())
            {
                if (managementObject[StringTable.TY()] != null)
                {
                    this.manufacturer = managementObject[StringTable.TY()].ToString();
                }
                if (managementObject[StringTable.aVv()] != null && Operators.CompareString(managementObject[StringTable.aVv()].ToString(), string.Empty, false) != 0)
                {
                    // The extra value is inserted before the first '|', so the text after it stays
                    // in place for the later trimming.
                    int num = this.manufacturer.IndexOf('|');
                    if (num > -1)
                    {
                        this.manufacturer = this.manufacturer.Insert(num, StringTable.d() + managementObject[StringTable.aVv()].ToString());
                    }
                }
                if (option >= 1)
                {
                    int num2 = this.manufacturer.IndexOf('|');
                    // Keeps the text before the second '|'. For example, "A|B|C" becomes "A|B".
                    if (num2 > -1 && checked(num2 + 1) < this.manufacturer.Length)
                    {
                        int num3 = this.manufacturer.IndexOf('|', checked(num2 + 1));
                        if (num3 > -1)
                        {
                            this.manufacturer = this.manufacturer.Substring(0, num3);
                        }
                    }
                }
                if (managementObject[StringTable.aVo()] != null)
                {
                    this.deviceId = managementObject[StringTable.aVo()].ToString();
                }
                if (option < 3)
                {
                    if (option < 1 && managementObject[StringTable.aVW()] != null)
                    {
                        this.caption = managementObject[StringTable.aVW()].ToString();
                    }
                    // This property has no null check. A missing value throws
                    // NullReferenceException out of the constructor.
                    this.installedOn = DateParser.ParseWmiDate(managementObject[StringTable.aVw()].ToString());
                    if (managementObject[StringTable.aVX()] != null)
                    {
                        this.uuid = managementObject[StringTable.aVX()].ToString();
                    }
                    if (managementObject[StringTable.aVx()] != null)
                    {
                        this.edition = managementObject[StringTable.aVx()].ToString();
                    }
                }
                // Upper-casing comes last so it covers values changed earlier in the same pass.
                if (option >= 2)
                {
                    this.manufacturer = this.manufacturer.ToUpper();
                    this.deviceId = this.deviceId.ToUpper();
                    this.edition = this.edition.ToUpper();
                }
            }
        }

        public OsInfo(string name, string osManufacture, DateTime installDate, string serialNumber, string userName, string bootDevice)
        {
            this.caption = string.Empty;
            this.manufacturer = string.Empty;
            this.uuid = string.Empty;
            this.deviceId = string.Empty;
            this.edition = string.Empty;
            this.caption = name;
            this.manufacturer = osManufacture;
            this.installedOn = installDate;
            this.uuid = serialNumber;
            this.deviceId = userName;
            this.edition = bootDevice;
        }

        public string GetCaption()
        {
            return this.caption;
        }

        public string GetManufacturer()
        {
            return this.manufacturer;
        }

        public DateTime GetInstalledOn()
        {
            return this.installedOn;
        }

        public string GetUuid()
        {
            return this.uuid;
        }

        public string GetDeviceId()
        {
            return this.deviceId;
        }

        public string GetEdition()
        {
            return this.edition;
        }

        private string caption;
        private string manufacturer;
        private DateTime installedOn;
        private string uuid;
        private string deviceId;
        private string edition;
    }
}
