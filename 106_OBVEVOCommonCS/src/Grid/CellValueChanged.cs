/*
 * Handler signature for cell-value-changed events: the sender plus a DataGridCellEventArgs.
 */
namespace OBVEVO.Common.CS.Grid
{
	public delegate void CellValueChangedEventHandler(object sender, DataGridCellEventArgs e);
}
