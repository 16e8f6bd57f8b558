/*
 * Describes a script exception: source url, line and column numbers, and the error object.
 */
namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsExceptionDetails
    {
        public string url { get; set; }
        public int lineNumber { get; set; }
        public int columnNumber { get; set; }
        public DevToolsErrorMessage exception { get; set; }
    }
}
