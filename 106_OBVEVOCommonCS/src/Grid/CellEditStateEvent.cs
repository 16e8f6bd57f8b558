/*
 * Handler signature for cell edit-state events: the sender plus a DataGridCellEditStateEventArgs.
 */
namespace OBVEVO.Common.CS.Grid
{
	public delegate void CellEditStateEventHandler(object sender, DataGridCellEditStateEventArgs e);
}
