/*
 * Row-parsing step for Massa import. It creates Massa PreviewRow objects, supplies the group list,
 * lazily creates one SelectPanelItem as its default panel source, and turns IsVisibleFieldName
 * off.
 */
using System.Windows.Forms;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Massa;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class Step_ParseRows : Step_ParseRowsBase
    {
        ISelectPanelItem _DefaultSelectPanelItem;
        protected override ISelectPanelItem DefaultSelectPanelItem
        {
            get
            {
                if (_DefaultSelectPanelItem == null)
                {
                    _DefaultSelectPanelItem = new SelectPanelItem();
                }
                return _DefaultSelectPanelItem;
            }
        }


        protected override object[] GetAllListGroups()
        {
            // A temporary PreviewRow is built only to reach the instance method. Each call reads
            // the groups from the database again through ItemGroupBO.
            return (new PreviewRow()).GetAllListGroups();
        }

        protected override PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups = null)
        {
            // All arguments, including the optional group list, are passed straight to the
            // PreviewRow constructor.
            return new PreviewRow(settings, orow, cvmap, itypecolumn, note, allGroups);
        }

        protected override bool IsVisibleFieldName
        {
            get
            {
                return false;
            }
        }


     
    }
}
