/*
 * Calls for the expired-license screen: a buy action and the info email.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    public interface IBridgeExpiredLicense
    {
        void ClickBuy();

        string GetInfoEmail();
    }
}
