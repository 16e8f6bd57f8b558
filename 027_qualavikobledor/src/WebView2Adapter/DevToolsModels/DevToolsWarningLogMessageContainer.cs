/*
 * Wrapper holding a single log entry under the key entry.
 */
namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsWarningLogMessageContainer
    {
        public DevToolsWarningLogMessage entry { get; set; }
    }
}
