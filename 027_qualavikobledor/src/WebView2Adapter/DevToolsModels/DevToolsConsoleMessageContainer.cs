/*
 * Wrapper holding a single console message under the key message.
 */
namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsConsoleMessageContainer
    {
        public DevToolsConsoleMessage message { get; set; }
    }
}
