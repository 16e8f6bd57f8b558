/*
 * Shares a log4net logger and makes DataViews over a table with adding, editing and deleting rows
 * switched off.
 */
using System.Data;

using log4net;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Utils.
	/// </summary>
	public class Utils
	{
		public static readonly ILog Log = LogManager.GetLogger(typeof (Utils));

		static public DataView CreateDataView(DataTable table)
		{
			DataView view = new DataView(table);
			view.AllowNew    = false;
			view.AllowEdit   = false;
			view.AllowDelete = false;

			return view;
		}
	}
}
