/*
 * Hands a select-all query on SystemTable and a UTF-8 writer for SystemTable.txt in the output
 * directory to QueryExporter; any exception is logged, not rethrown.
 */
using Tasks;
using Configuration;
using log4net;
using System;
using System.IO;
using System.Text;

namespace Registry
{
    public class SystemTableExport : ReportTask
    {
        private readonly ILog log = LogManager.GetLogger(typeof(SystemTableExport));

        public SystemTableExport(string name)
            : base(name)
        {
        }

        public override void Run()
        {
            try
            {
                // The false argument overwrites an earlier export instead of appending to it.
                using (StreamWriter streamWriter = new StreamWriter(Path.Combine(OutputDirectory, "SystemTable.txt"), false, Encoding.UTF8))
                {
                    QueryExporter.ExportQuery("select * from SystemTable", streamWriter);
                }
            }
            catch (Exception ex)
            {
                this.log.Error(ex);
            }
        }
    }
}
