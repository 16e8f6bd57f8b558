using System.Windows.Forms;

namespace OBVEVO.SharpUtils;

/// <summary>
/// Runs the ajax call of the debtor page (its options object) through AjaxRequest.
/// </summary>
public class DebtorAjaxHelper
{
    public DebtorAjaxHelper(WebBrowser browser, object options)
    {
        AjaxRequest.Send(browser, options);
    }
}
