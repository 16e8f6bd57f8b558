/*
 * A COM-visible view contract: getters for name, content, token, version and emails, an IsAMA
 * check, and SaveToAMA, which takes JSON.
 */
using System.Runtime.InteropServices;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    [ComVisible(true)]
    public interface IView
    {
        string GetViewName();

        bool IsAMA();

        string GetViewContent();

        void SaveToAMA(string json);

        string GetToken();

        string GetVersion();

        string GetSupportEmail();

        string GetInfoEmail();
    }
}
