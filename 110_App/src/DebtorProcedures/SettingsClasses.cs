/*
 * Defines the report shapes that DiagnosticsHardware.cs fills: SystemReport holds one object per
 * section, and each section class exposes private fields through get/set properties marked
 * DataMember. Data-contract serialization therefore writes those property names, even where a
 * backing field is named differently. The values are display text rather than typed data, e.g.
 * megabyte counts already joined with a suffix, so consumers receive strings formatted by the
 * readers.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace DebtorProcedures
{
    /// <summary>
    /// Every section starts null and nothing here creates one, so a report carries only the
    /// sections a caller assigned.
    /// </summary>
    [DataContract]
    public class SystemReport
    {
        private BoardInfo cpu;
        private MemoryInfo ramHardware;
        private OsInfo os;
        private DeviceInfo hdd;
        private FileDetails file;
        private NetworkInfo network;
        private DisplayInfo monitorsHardware;

        [DataMember]
        public BoardInfo Board
        {
            get { return this.cpu; }
            set { this.cpu = value; }
        }

        [DataMember]
        public MemoryInfo Memory
        {
            get { return this.ramHardware; }
            set { this.ramHardware = value; }
        }

        [DataMember]
        public OsInfo OperatingSystem
        {
            get { return this.os; }
            set { this.os = value; }
        }

        [DataMember]
        public DeviceInfo Device
        {
            get { return this.hdd; }
            set { this.hdd = value; }
        }

        [DataMember]
        public FileDetails File
        {
            get { return this.file; }
            set { this.file = value; }
        }

        [DataMember]
        public NetworkInfo Network
        {
            get { return this.network; }
            set { this.network = value; }
        }

        [DataMember]
        public DisplayInfo Display
        {
            get { return this.monitorsHardware; }
            set { this.monitorsHardware = value; }
        }
    }

    /// <summary>
    /// BoardReader stores the name text in Name, its two-way choice in Category, and the raw third
    /// and fourth property texts in Version and SerialNumber. The fields arch, frequency and cores
    /// back the last three.
    /// </summary>
    [DataContract]
    public class BoardInfo
    {
        private string name;
        private string arch;
        private string frequency;
        private string cores;

        [DataMember]
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        [DataMember]
        public string Category
        {
            get { return this.arch; }
            set { this.arch = value; }
        }

        [DataMember]
        public string Version
        {
            get { return this.frequency; }
            set { this.frequency = value; }
        }

        [DataMember]
        public string SerialNumber
        {
            get { return this.cores; }
            set { this.cores = value; }
        }
    }

    /// <summary>
    /// Capacity is whole megabytes plus a table suffix, taken from the last result MemoryReader
    /// parsed.
    /// </summary>
    [DataContract]
    public class MemoryInfo
    {
        private string total;

        [DataMember]
        public string Capacity
        {
            get { return this.total; }
            set { this.total = value; }
        }
    }

    /// <summary>
    /// Version is the full Environment.OSVersion text and MajorVersion and MinorVersion are its
    /// parts as strings. Caption, backed by architecture, holds GetOSArchitecture's first query
    /// result, and FrameworkVersion holds the detector's text or an empty string.
    /// </summary>
    [DataContract]
    public class OsInfo
    {
        private string version;
        private string architecture;
        private string minor;
        private string major;
        private string dotNetVersion;

        [DataMember]
        public string Version
        {
            get { return this.version; }
            set { this.version = value; }
        }

        [DataMember]
        public string Caption
        {
            get { return this.architecture; }
            set { this.architecture = value; }
        }

        [DataMember]
        public string MinorVersion
        {
            get { return this.minor; }
            set { this.minor = value; }
        }

        [DataMember]
        public string MajorVersion
        {
            get { return this.major; }
            set { this.major = value; }
        }

        [DataMember]
        public string FrameworkVersion
        {
            get { return this.dotNetVersion; }
            set { this.dotNetVersion = value; }
        }
    }

    [DataContract]
    public class DeviceInfo
    {
        private string name;
        private string id;
        private string description;

        [DataMember]
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        [DataMember]
        public string Id
        {
            get { return this.id; }
            set { this.id = value; }
        }

        [DataMember]
        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }
    }

    /// <summary>
    /// Path holds the label passed to FileReader as name, not the inspected path. Size and
    /// FreeSpace are truncated megabyte counts with a suffix, and Created is the creation time's
    /// default ToString text.
    /// </summary>
    [DataContract]
    public class FileDetails
    {
        private string fileCreated;
        private string fileName;
        private string fileSize;
        private string diskFreeSpace;

        [DataMember]
        public string Created
        {
            get { return this.fileCreated; }
            set { this.fileCreated = value; }
        }

        [DataMember]
        public string Path
        {
            get { return this.fileName; }
            set { this.fileName = value; }
        }

        [DataMember]
        public string Size
        {
            get { return this.fileSize; }
            set { this.fileSize = value; }
        }

        [DataMember]
        public string FreeSpace
        {
            get { return this.diskFreeSpace; }
            set { this.diskFreeSpace = value; }
        }
    }

    [DataContract]
    public class NetworkInfo
    {
        private string name;
        private string description;
        private string status;

        [DataMember]
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        [DataMember]
        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        [DataMember]
        public string Status
        {
            get { return this.status; }
            set { this.status = value; }
        }
    }

    /// <summary>
    /// MonitorCount comes from SystemInformation independently of the list, so it can exceed
    /// Monitors.Count when screen enumeration stops early.
    /// </summary>
    [DataContract]
    public class DisplayInfo
    {
        private int monitorCount;
        private List<Monitor2> monitor;

        [DataMember]
        public int MonitorCount
        {
            get { return this.monitorCount; }
            set { this.monitorCount = value; }
        }

        /// <summary>
        /// DisplayReader always sets this to a list, possibly empty; a DisplayInfo built elsewhere
        /// may leave it null.
        /// </summary>
        [DataMember]
        public List<Monitor2> Monitors
        {
            get { return this.monitor; }
            set { this.monitor = value; }
        }
    }

    /// <summary>
    /// Unlike the other section types, it carries no data-contract attributes, so its serialized
    /// form inside DisplayInfo.Monitors follows the serializer's rules for plain types.
    /// </summary>
    public class Monitor2
    {
        private string deviceName;
        private bool primary;
        private string resolution;
        private string scaling;

        public string DeviceName
        {
            get { return this.deviceName; }
            set { this.deviceName = value; }
        }

        /// <summary>
        /// Copied from Screen.Primary for the screen the entry was built from.
        /// </summary>
        public bool IsPrimary
        {
            get { return this.primary; }
            set { this.primary = value; }
        }

        public string Bounds
        {
            get { return this.resolution; }
            set { this.resolution = value; }
        }

        /// <summary>
        /// Formatted percentage from GetMonitorScaling; it is identical for every monitor in one
        /// report.
        /// </summary>
        public string Scale
        {
            get { return this.scaling; }
            set { this.scaling = value; }
        }
    }
}
