namespace Tasks
{
    using System;
    using System.IO;
    using Configuration;
    using log4net;

    /// <summary>
    /// Выгрузка списка управляющих
    /// </summary>
    public class ManagersReport : ReportTask
    {
        /// <summary>
        /// логгер
        /// </summary>
        private readonly ILog Log = LogManager.GetLogger(typeof(ManagersReport));

        /// <summary>
        /// Initializes a new instance of the <see cref="ManagersReport" /> class.
        /// </summary>
        /// <param name="outputDirectory">The output directory.</param>
        public ManagersReport(string outputDirectory)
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
                using (StreamWriter fs = new StreamWriter(Path.Combine(this.OutputDirectory, "Managers.txt"), false, System.Text.Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select lastname, firstname, middlename from Manager", fs);
                }
            }
            catch (Exception e)
            {
                this.Log.Error(e);
            }
        }
    }
}
