using System.Windows.Forms;

namespace OBVEVO.SharpUtils;

/// <summary>
/// Runs the ajax call of the creditor page (its options object) through AjaxRequest.
/// </summary>
public class CreditorAjaxHelper
{
    public CreditorAjaxHelper(WebBrowser browser, object options)
    {
        AjaxRequest.Send(browser, options);
    }
}
