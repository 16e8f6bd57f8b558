/*
 * Publish tab calls: tab name, content and ready signal, a newspaper lookup, the media and message
 * data forms, the Efrsb link text, and info messages.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedurePropsPublishTabExternal<T>
    {
        string GetTabName();

        string GetContentForTab();

        string OpenNewsPaperLookup();

        string OpenMassMediaForm();

        void TabReady();

        void ShowInfoMessage(string message);

        string OpenFormDataMessageEfrsb();

        string GetEfrsbDataLinkText();
    }
}
