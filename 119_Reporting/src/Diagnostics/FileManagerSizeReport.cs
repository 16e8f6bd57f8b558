namespace Diagnostics
{
    using System;
    using System.IO;
    using Configuration;
    using log4net;
    using Tasks;

    /// <summary>
    /// Папки файлового менеджера AMA
    /// </summary>
    public class FileManagerSizeReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(FileManagerSizeReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="FileManagerSizeReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public FileManagerSizeReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "FileManSize.txt"), false, System.Text.Encoding.UTF8))
                {
                    AppPaths ap = new AppPaths();
                    foreach (string d in Directory.GetDirectories(ap.amafm))
                    {
                        DirectoryInfo diInfo = new DirectoryInfo(d);
                        fs.WriteLine("Name: " + diInfo.Name);
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                this.Log.Error(e);
            }
        }
    }
}
