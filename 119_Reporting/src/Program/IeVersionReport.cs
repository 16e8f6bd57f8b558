/*
 * Reads five values from the HKLM key named in the calls and writes them to IEVersion.txt in the
 * output directory. The order is Build, svcUpdateVersion, svcVersion, Version, W2kVersion. Any
 * error is logged and ends the report.
 */
namespace Program
{
    using System;
    using System.IO;
    using log4net;
    using Microsoft.Win32;
    using Tasks;

    /// <summary>
    /// Версия Internet Explorer из реестра
    /// </summary>
    public class IeVersionReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(IeVersionReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="IeVersionReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public IeVersionReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "IEVersion.txt"), false, System.Text.Encoding.UTF8))
                {
                    // Registry.GetValue returns the given default, string.Empty, when a value is
                    // missing and null when the key itself is missing, and writing either adds
                    // nothing. No separator is written between values, so values "11" and "9" end
                    // up as "119".
                    fs.Write(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer", "Build", string.Empty));
                    fs.Write(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer", "svcUpdateVersion", string.Empty));
                    fs.Write(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer", "svcVersion", string.Empty));
                    fs.Write(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer", "Version", string.Empty));
                    fs.Write(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer", "W2kVersion", string.Empty));
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
