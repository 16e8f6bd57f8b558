/*
 * Calls for the subscription-expired screen: OpenRsit and the info email.
 */
using System.Security.Permissions;

namespace OBVEVO.WebForms.Interfaces.BrowsersExternal
{
    public interface IBridgeSubscriptionExpired
    {
        void OpenRsit();

        string GetInfoEmail();
    }
}
