/*
 * Checks whether the WMI root\default namespace can be bound and records Success! or Fail! in
 * TestWMI.txt in the output directory.
 */
using Tasks;
using log4net;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Diagnostics
{
    public class WmiCheck : ReportTask
    {
        private ILog log = LogManager.GetLogger(typeof(WmiCheck));

        public WmiCheck(string name)
            : base(name)
        {
        }

        public override void Run()
        {
            try
            {
                using (StreamWriter streamWriter = new StreamWriter(Path.Combine(OutputDirectory, "TestWMI.txt"), false, Encoding.UTF8))
                {
                    // A failed bind throws; the file was already created by then, so it is left
                    // empty and the error is logged.
                    streamWriter.WriteLine(Marshal.BindToMoniker("winmgmts:root\\default") != null ? "Success!" : "Fail!");
                }
            }
            catch (Exception ex)
            {
                this.log.Error(ex);
            }
        }
    }
}
