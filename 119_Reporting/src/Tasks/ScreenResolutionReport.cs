/*
 * Walks the HKLM video key given in the code two levels deep: one subkey per monitor, then that
 * monitor's settings subkeys. It counts settings whose Attach.ToDesktop value parses to 1 and
 * writes each non-empty default resolution, followed by the total count, to ScreenRes.txt. A
 * missing key at either of the first two levels is skipped. Any exception is logged and ends the
 * report.
 */
namespace Tasks
{
    using System;
    using System.IO;
    using log4net;
    using Microsoft.Win32;

    /// <summary>
    /// Класс пишет информацию о разрешении экрана
    /// </summary>
    public class ScreenResolutionReport : ReportTask
    {
        /// <summary>
        /// The logger
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ScreenResolutionReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ScreenResolutionReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ScreenResolutionReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "ScreenRes.txt"), false, System.Text.Encoding.UTF8))
                {
                    // адрес в реестре
                    string videoKeyPath = @"SYSTEM\CurrentControlSet\Hardware Profiles\UnitedVideo\CONTROL\VIDEO";

                    // количество работающих мониторов
                    int activeMonitors = 0;
                    // OpenSubKey returns null when the key does not exist, so a machine without
                    // this key gets only the final line, 0 Active monitor/s found.
                    using (RegistryKey videoKey = Registry.LocalMachine.OpenSubKey(videoKeyPath))
                    {
                        if (videoKey != null)
                        {
                            foreach (string monitorKeyName in videoKey.GetSubKeyNames())
                            {
                                using (RegistryKey monitorKey = Registry.LocalMachine.OpenSubKey(videoKeyPath + @"\" + monitorKeyName))
                                {
                                    if (monitorKey != null)
                                    {
                                        foreach (string settingsKeyName in monitorKey.GetSubKeyNames())
                                        {
                                            // attached stays 0 unless Attach.ToDesktop exists and
                                            // parses as an integer, and only the value 1 raises
                                            // the count.
                                            int attached = 0;

                                            // HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Hardware Profiles\UnitedVideo\CONTROL\VIDEO\(номер монитора)\0000\Attach.ToDesktop
                                            if (monitorKey.OpenSubKey(settingsKeyName).GetValue("Attach.ToDesktop") != null && int.TryParse(monitorKey.OpenSubKey(settingsKeyName).GetValue("Attach.ToDesktop").ToString(), out attached))
                                            {
                                                if (attached == 1) activeMonitors++;
                                            }

                                            object xResolution = monitorKey.OpenSubKey(settingsKeyName).GetValue("DefaultSettings.XResolution");
                                            object yResolution = monitorKey.OpenSubKey(settingsKeyName).GetValue("DefaultSettings.YResolution");
                                            // A resolution is written only when XResolution is
                                            // present and non-empty. The Monitor number printed is
                                            // the running count of attached entries so far, not an
                                            // index. For example, an attached 1920x1080 entry
                                            // followed by an unattached 1024x768 entry prints
                                            // Monitor: 1 twice.
                                            if (xResolution != null && xResolution.ToString() != string.Empty)
                                            {
                                                // Write adds no line break, so entries run together.
                                                // "Monitor: 1" followed by "1920x1080" appears as
                                                // Monitor: 11920x1080.
                                                fs.Write("Monitor: " + activeMonitors.ToString());
                                                fs.Write(xResolution?.ToString() + "x" + yResolution?.ToString());
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // The total is written after the whole walk, so it counts attached entries
                    // across all monitors and follows the last resolution on the same line.
                    fs.Write(activeMonitors.ToString() + " Active monitor/s found");
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
