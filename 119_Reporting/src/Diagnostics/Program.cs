namespace Diagnostics
{
    using System;
    using System.IO;
    using Tasks;
    using Configuration;
    using log4net;

    /// <summary>
    /// Выгрузка таблицы ActionDocument
    /// </summary>
    public class ActionDocumentReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ActionDocumentReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ActionDocumentReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ActionDocumentReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "ActionDocument.txt"), false, System.Text.Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select * from ActionDocument", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
