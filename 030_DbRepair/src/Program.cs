using System;
using System.Linq;
using System.Windows.Forms;
using App.Http;
using log4net;

namespace DbRepair
{
    /// <summary>
    /// Database repair tool, started by the main program as
    /// AMAssistantDbRepairTools.exe "--backuppath=…" "--dbpath=…" [--quite]; the exit code is a
    /// <see cref="CompactProcessExitCodes"/>. With --quite it runs without its window and writes its
    /// progress to the standard output, which the caller reads.
    /// </summary>
    internal static class Program
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Program));

        [STAThread]
        private static int Main(string[] args)
        {
            string Arg(string name) => args.Where(a => a.StartsWith(name + "=")).Select(a => a.Substring(name.Length + 1)).FirstOrDefault();
            var quiet = args.Contains("--quite");
            try
            {
                var repairer = new DatabaseRepairer();
                var job = new RepairJob(repairer, Arg("--dbpath"), Arg("--backuppath"));
                if (quiet)
                {
                    job.Message += Console.WriteLine;
                    return (int)job.Run();
                }
                Application.EnableVisualStyles();
                using (var form = new RepairForm(job))
                {
                    Application.Run(form);
                    return (int)job.Result;
                }
            }
            catch (Exception ex)
            {
                log.Error(ex);
                if (quiet) { Console.WriteLine(ex.Message); }
                else { MessageDialogs.ShowError(null, ex); }
                return (int)CompactProcessExitCodes.FailByError;
            }
        }
    }
}
