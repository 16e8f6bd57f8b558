/*
 * Captures the output of the Windows systeminfo tool into SystemInfo.txt in the task's output
 * directory, overwriting any earlier file; any failure is logged and not rethrown.
 */
using Tasks;
using log4net;
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace Diagnostics
{
    public class SystemInfoReport : ReportTask
    {
        private readonly ILog log = LogManager.GetLogger(typeof(SystemInfoReport));

        public SystemInfoReport(string name)
            : base(name)
        {
        }

        public override void Run()
        {
            try
            {
                Process process = new Process();
                process.StartInfo.FileName = "systeminfo.exe";
                // Redirecting standard output requires UseShellExecute to be false.
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.RedirectStandardOutput = true;
                process.Start();
                using (StreamWriter streamWriter = new StreamWriter(Path.Combine(OutputDirectory, "SystemInfo.txt"), false, Encoding.UTF8))
                {
                    // ReadToEnd blocks until the tool closes its output, so the file holds the
                    // complete report.
                    streamWriter.Write(process.StandardOutput.ReadToEnd());
                }
            }
            catch (Exception ex)
            {
                this.log.Error(ex);
            }
        }
    }
}
