namespace Reporting
{
    using System;
    using System.IO;
    using Tasks;
    using Configuration;
    using log4net;

    /// <summary>
    /// Выгрузка таблицы Document
    /// </summary>
    public class DocumentsReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(DocumentsReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentsReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public DocumentsReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "Documents.txt"), false, System.Text.Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select * from Document", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
