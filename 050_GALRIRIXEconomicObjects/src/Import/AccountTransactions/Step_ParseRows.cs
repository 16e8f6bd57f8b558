/*
 * Adapts the shared row-parsing step to account transactions. Each source row becomes a
 * PreviewRow, which chooses Income or Outcome. Panels come from one SelectPanelItem, which is
 * created on first use.
 */
using System.Data;
using System.Windows.Forms;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	public class Step_ParseRows : GALRIRIX.Economic.Import.Step_ParseRowsBase {
		private ISelectPanelItem selectPanelItem;
		protected override GALRIRIX.Economic.Import.ISelectPanelItem DefaultSelectPanelItem {
			get {
				if (selectPanelItem == null) selectPanelItem = new SelectPanelItem();
				return selectPanelItem;
			} // get
		} // DefaultSelectPanelItem

		/// <summary>
		/// allGroups exists only to match the base signature and is not passed on, because
		/// PreviewRow takes no group data.
		/// </summary>
		protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null) {
			return new PreviewRow(settings, orow, cvmap, itypecolumn, note);
		} //	CreatePreviewRow

		protected override bool IsVisibleFieldName { get { return false; } }
	} // Step_ParseRows
} //	GALRIRIX.Economic.Objects.Import.AccountTransactions
