namespace Reporting
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using log4net;
    using Tasks;

    /// <summary>
    /// Запущенные службы (net start)
    /// </summary>
    public class NetStartReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(NetStartReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="NetStartReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public NetStartReport(string outputDirectory)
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
                Process netStart = new Process();
                netStart.StartInfo.FileName = "net";
                netStart.StartInfo.Arguments = "start";
                netStart.StartInfo.UseShellExecute = false;
                netStart.StartInfo.RedirectStandardOutput = true;
                netStart.Start();

                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "NetStart.txt"), false, System.Text.Encoding.UTF8))
                {
                    fs.Write(netStart.StandardOutput.ReadToEnd());
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
