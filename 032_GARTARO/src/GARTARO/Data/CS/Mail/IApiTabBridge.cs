using System;
using System.Windows.Forms;
using OBVEVO.Domain.Mail.RPSS;

namespace GARTARO.Data.CS.Mail
{
    /// <summary>
    /// What the postal API tab's page object needs from the program (132's ApiTabControl): a letter's
    /// tracking by its barcode.
    /// </summary>
    public interface IApiTabBridge
    {
        LetterTracking GetTrackingInfo(string barcode);
    }

    /// <summary>
    /// The view hosting the postal API tab's page (132's ApiTabControl): the window for messages, a
    /// script call into the page, and running a delegate on the view's thread.
    /// </summary>
    public interface IApiTabView
    {
        IWin32Window Owner { get; }
        void InvokeScript(string scriptName, params object[] scriptArgs);
        object Invoke(Delegate method);
    }
}
