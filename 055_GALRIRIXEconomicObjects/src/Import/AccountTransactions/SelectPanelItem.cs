/*
 * Maps an item type to the panel that shows it. Panels is built on first use and holds one
 * UCIncome and one UCOutcome. SelectPanel returns the first panel whose CurrentType matches, or
 * null when none does.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Import;

using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class SelectPanelItem : ISelectPanelItem
    {
        public PanelItem[] Panels => m_panels ?? (m_panels = new PanelItem[]
        {
            new UCIncome(),
            new UCOutcome(),
        });
        private PanelItem[] m_panels;

        public PanelItem SelectPanel(Type type) => Panels.FirstOrDefault(a => a.CurrentType == type);
    }
}
