using System.Windows.Forms;

namespace OBVEVO.SharpUtils;

/// <summary>
/// Runs the ajax call of the auction page (its options object) through AjaxRequest.
/// </summary>
public class AuctionAjaxHelper
{
    public AuctionAjaxHelper(WebBrowser browser, object options)
    {
        AjaxRequest.Send(browser, options);
    }
}
