/*
 * Declares the same select, save and cancel shape as IClosingProceduresList, but the view is
 * filtered by a query string instead of paged.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Maintenance
{
    public interface IDeletingProceduresExternal
    {
        string GetViewContent(string proceduresQueryJson);

        string SetSelected(string selectedDataJson);

        string SetSelectedAll(bool isSelected);

        void SaveAndClose();

        void Cancel();
    }
}
