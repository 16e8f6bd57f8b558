/*
 * Queries WMI Win32_LogicalDisk for disks with DriveType 3 and writes a block of labelled lines
 * for each disk to DiskSpace.txt in the output directory, replacing any earlier file. A disk's
 * Name, Volume, FileSystem, Size and FreeSpace lines come in that fixed order. Any exception,
 * whether from opening the file or from WMI, is logged and ends the report, leaving in the file
 * whatever lines were already written.
 */
namespace Configuration
{
    using System;
    using System.IO;
    using log4net;
    using Tasks;

    /// <summary>
    /// Свободное место на локальных дисках
    /// </summary>
    public class DiskSpaceReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(DiskSpaceReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="DiskSpaceReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public DiskSpaceReport(string outputDirectory)
            : base(outputDirectory)
        {
        }

        /// <summary>
        /// Writes this instance.
        /// </summary>
        public override void Run()
        {
            try
            {
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "DiskSpace.txt"), false, System.Text.Encoding.UTF8))
                {
                    // DriveType 3 limits the results to local fixed disks, so network, removable
                    // and optical drives are not listed.
                    System.Management.ManagementObjectSearcher findDisk = new System.Management.ManagementObjectSearcher("select FreeSpace, FileSystem, Size, Name, VolumeName, VolumeSerialNumber from Win32_LogicalDisk where DriveType = 3"); // Local Disk
                    foreach (System.Management.ManagementObject queryObj in findDisk.Get())
                    {
                        // Each property is written only when WMI returns a value for it, so a disk
                        // without a volume label simply has no Volume line. Size and FreeSpace are
                        // the raw byte counts as WMI reports them, not rounded units.
                        if (queryObj["Name"] != null) fs.WriteLine("Name Disk: " + queryObj["Name"]?.ToString());
                        if (queryObj["VolumeName"] != null) fs.WriteLine("Volume: " + queryObj["VolumeName"]?.ToString());
                        if (queryObj["FileSystem"] != null) fs.WriteLine("FileSystem: " + queryObj["FileSystem"]?.ToString());
                        if (queryObj["Size"] != null) fs.WriteLine("Size: " + queryObj["Size"]?.ToString());
                        if (queryObj["FreeSpace"] != null) fs.WriteLine("FreeSpace: " + queryObj["FreeSpace"]?.ToString());
                    }
                }
            }
            catch (System.Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
