namespace Diagnostics
{
    using System;
    using System.IO;
    using Tasks;
    using Configuration;
    using log4net;

    /// <summary>
    /// Выгрузка таблицы DocumentArchive
    /// </summary>
    public class DocumentArchiveReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(DocumentArchiveReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentArchiveReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public DocumentArchiveReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "DocumentArchive.txt"), false, System.Text.Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select * from DocumentArchive", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
