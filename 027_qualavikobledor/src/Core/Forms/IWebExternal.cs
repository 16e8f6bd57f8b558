namespace qualavik.obledor.Core.Forms
{
    /// <summary>
    /// The object a dialog hands to its page (window.chrome.webview.hostObjects.external); the
    /// dialog sets itself as its View.
    /// </summary>
    public interface IWebExternal
    {
        IWebForm View { get; set; }
    }
}
