/*
 * Handler signature for cell-format events: the sender plus a DataGridFormatCellEventArgs.
 */
namespace OBVEVO.Common.CS.Grid
{
	public delegate void FormatCellEventHandler(object sender, DataGridFormatCellEventArgs e);
}
