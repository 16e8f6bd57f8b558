/*
 * CreateView wraps a DataTable in a DataView that forbids adding, editing and deleting rows
 * through the view; the class also exposes a shared logger, and CustomFieldNames holds one
 * field-name constant.
 */
using System.Data;
using log4net;

namespace PersonalPropertyReports
{
    public class ViewFactory
    {
        public static readonly ILog Log = LogManager.GetLogger(typeof(ViewFactory));

        public static DataView CreateView(DataTable table)
        {
            return new DataView(table)
            {
                AllowNew = false,
                AllowEdit = false,
                AllowDelete = false
            };
        }
    }

    public class CustomFieldNames
    {
        public const string CustomFieldName = "CustomField";
    }
}
