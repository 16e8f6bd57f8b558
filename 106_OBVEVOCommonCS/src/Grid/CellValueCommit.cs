/*
 * Handler signature for cell-value-commit events: the sender plus a
 * DataGridCellValueCommitEventArgs.
 */
namespace OBVEVO.Common.CS.Grid
{
	public delegate void CellValueCommitEventHandler(object sender, DataGridCellValueCommitEventArgs e);
}
