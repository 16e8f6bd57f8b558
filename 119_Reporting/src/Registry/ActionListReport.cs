namespace Registry
{
    using System;
    using System.IO;
    using Configuration;
    using log4net;
    using Tasks;

    /// <summary>
    /// Выгрузка таблицы ActionList
    /// </summary>
    public class ActionListReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ActionListReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ActionListReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ActionListReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "ActionList.txt"), false, System.Text.Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select * from ActionList", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
