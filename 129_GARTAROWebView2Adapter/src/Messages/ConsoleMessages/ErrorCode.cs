namespace GARTARO.WebView2Adapter.Messages.ConsoleMessages
{
    /// <summary>
    /// The code a form hands to its page's fail callback (window.externalObj.fail) in lower case, after a request of
    /// the page failed on the program's side.
    /// </summary>
    public enum ErrorCode
    {
        Error
    }
}
