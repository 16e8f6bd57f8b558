/*
 * Handler signature for cell-value-changing events: the sender plus a
 * DataGridCellValueChangingEventArgs.
 */
namespace OBVEVO.Common.CS.Grid
{
	public delegate void CellValueChangingEventHandler(object sender, DataGridCellValueChangingEventArgs e);
}
