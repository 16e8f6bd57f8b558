/*
 * Supplies the four Massa editing panels, created together on first access and then reused.
 * SelectPanel returns the panel whose CurrentType equals the given type, or null when none
 * matches.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Massa;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class SelectPanelItem : ISelectPanelItem
    {
        private PanelItem[] _panels;
        public PanelItem[] Panels
        {
            get 
            {
                if (_panels == null)
                {
                    _panels = new PanelItem[]
                    {
                        new UCMassaObject(),
                        new UCMassaNDS(),
                        new UCMassaCash(),
                        new UCMassaDeptorsDebt()
                    };
                }
                return _panels;
            }
        }

        public PanelItem SelectPanel(Type type)
        {
            // Types are compared for exact equality, so a subtype of a panel's CurrentType does
            // not select that panel.
            return Panels.FirstOrDefault(a => a.CurrentType == type);
        }
    }
}
