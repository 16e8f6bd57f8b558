/*
 * Wraps a DataTable in a view that blocks adding, editing and deleting rows, and provides one
 * shared log4net logger.
 */
using System.Data;


using log4net;

namespace GALRIRIX.Economic.Import
{
    public class Utils
    {
        public static readonly ILog Log = LogManager.GetLogger(typeof(Utils));

        /// <summary>
        /// Невозможно добавлять или изменять данные в таблице
        /// </summary>
        public static DataView CreateDataView(DataTable table)
        {
            DataView v = new DataView(table);
            v.AllowNew = false;
            v.AllowEdit = false;
            v.AllowDelete = false;
            return v;
        }
    }
}
