/*
 * Maps an item type to its editing panel by checking CurrentType against one income panel and one
 * outcome panel, which are built on first use.
 */
using System;
using System.Linq;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	public class SelectPanelItem : GALRIRIX.Economic.Import.ISelectPanelItem {
		private GALRIRIX.Economic.Import.PanelItem[] panels;
		public GALRIRIX.Economic.Import.PanelItem[] Panels {
			get {
				if (panels == null)
					panels = new GALRIRIX.Economic.Import.PanelItem[] {
						new GALRIRIX.Economic.Objects.AccountTransactions.UCIncome(),
						new GALRIRIX.Economic.Objects.AccountTransactions.UCOutcome()
					};
				return panels;
			} // get
		} // Panels
		public PanelItem SelectPanel(Type type) {
			// FirstOrDefault returns null when no panel's CurrentType equals the type, so callers
			// must handle a missing panel.
			return Panels.FirstOrDefault( a => a.CurrentType == type );
		} // SelectPanel
	} // SelectPanelItem
} // GALRIRIX.Economic.Objects.Import.AccountTransactions
