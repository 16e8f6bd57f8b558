/*
 * Writes the three values exposed by AppPaths, amadb, amafm and amapath, as labelled lines into
 * AMAInfo.txt in the output directory. Any exception is logged and ends the report.
 */
namespace Reporting
{
    using System;
    using System.IO;
    using Configuration;
    using log4net;
    using Tasks;

    /// <summary>
    /// Пути AMA
    /// </summary>
    public class AmaInfoReport : ReportTask
    {
        private ILog Log = LogManager.GetLogger(typeof(AmaInfoReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="AmaInfoReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public AmaInfoReport(string outputDirectory)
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
                // If a file, not a folder, sits at the output path, it is deleted first.
                // File.Exists is false for a directory, so an existing output folder is left
                // untouched.
                if (File.Exists(this.OutputDirectory))
                {
                    File.Delete(this.OutputDirectory);
                }

                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "AMAInfo.txt"), false, System.Text.Encoding.UTF8))
                {
                    AppPaths ap = new AppPaths();

                    fs.WriteLine("amadb: " + ap.amadb);
                    fs.WriteLine("amafm: " + ap.amafm);
                    fs.WriteLine("amapath " + ap.amapath);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
