/*
 * Row parsing step for the Massa import. It supplies the group list, builds Massa PreviewRows and
 * hides the field name. It creates one SelectPanelItem on first use. SelectPanelItem creates four
 * item panels on first use, for object, NDS, cash and debtors' debt. It returns the first panel
 * whose CurrentType equals the requested type.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;

using OBVEVO.Common.CS.UI.Dialogs;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Import;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects.UInterface;
using OBVEVO.Data;
using System.Linq.Expressions;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class Step_ParseRows : Step_ParseRowsBase
    {

        ISelectPanelItem ISPanel;
        protected override ISelectPanelItem DefaultSelectPanelItem
        {
            get
            {
                if (ISPanel == null) ISPanel = new SelectPanelItem();
                return ISPanel;
            }
        }

        protected override object[] GetAllListGroups()
        {
            // GetAllListGroups reads no row state, so a parameterless PreviewRow is enough to call
            // it.
            return (new PreviewRow()).GetAllListGroups();
        }

        protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
        {
            // The group list is passed through so each row can match its group cell against it.
            return new PreviewRow(settings, orow, cvmap, itypecolumn, note, allGroups);
        }

        protected override bool IsVisibleFieldName
        {
            get
            {
                return false;
            }
        }
        public Step_ParseRows() { }


    }



    public class SelectPanelItem : ISelectPanelItem
    {
        PanelItem[] panels = null;
        public PanelItem[] Panels
        {
            get
            {
                if (panels == null) panels = new PanelItem[] {

                    new UCMassaObject(),
                    new UCMassaNDS(),
                    new UCMassaCash(),
                    new UCMassaDeptorsDebt()

                };
                return panels;
            }
        }
        public PanelItem SelectPanel(Type type)
        {
            // Returns null when no panel handles the type.
            return Panels.FirstOrDefault(a => a.CurrentType == type);
        }
    }
}
