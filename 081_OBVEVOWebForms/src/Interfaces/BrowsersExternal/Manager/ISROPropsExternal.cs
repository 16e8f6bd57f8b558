/*
 * Declares SRO settings calls that read and save content, edit the address, print an envelope,
 * list and look up entries by title, and confirm a change.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Manager
{
    public interface ISROPropsExternal
    {
        string GetViewContent();

        string SaveContent(string sroPropsJson);

        string EditAddress(string sroAddressJson);

        string PrintEnvelope(string sroSettingsJson);

        void CloseForm();

        string GetSroList();

        string GetSRODataByTitle(string sroTitle);

        /// <summary>
        /// The confirmation returns a string rather than a bool.
        /// </summary>
        string ShowConfirmSROChangeDialog();
    }
}
