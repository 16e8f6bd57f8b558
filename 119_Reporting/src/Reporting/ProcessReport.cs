namespace Reporting
{
    using System;
    using System.IO;
    using log4net;
    using Tasks;

    /// <summary>
    /// класс проверяет процессы
    /// </summary>
    public class ProcessReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ProcessReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ProcessReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ProcessReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "Process.txt"), false, System.Text.Encoding.UTF8))
                {
                    System.Management.ManagementObjectSearcher searcher = new System.Management.ManagementObjectSearcher("select * from Win32_process");
                    foreach (System.Management.ManagementObject queryObj in searcher.Get())
                    {
                        if (queryObj["Caption"] != null) fs.WriteLine(queryObj["Caption"]);
                    }
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
