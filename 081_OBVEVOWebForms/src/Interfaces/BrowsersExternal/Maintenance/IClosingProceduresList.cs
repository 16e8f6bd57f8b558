/*
 * Declares calls for a selectable, paged procedure list with save and cancel actions.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Maintenance
{
    public interface IClosingProceduresList
    {
        /// <summary>
        /// offset and limit are ints that select one page of rows.
        /// </summary>
        string GetViewContent(int offset, int limit);

        string SetSelected(string selectedDataJson);

        string SetSelectedAll(bool isSelected);

        void SaveAndClose();

        void Cancel();
    }
}
