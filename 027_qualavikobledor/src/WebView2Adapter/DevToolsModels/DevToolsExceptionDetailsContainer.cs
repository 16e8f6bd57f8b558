/*
 * Wrapper holding exception details under the key exceptionDetails.
 */
namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsExceptionDetailsContainer
    {
        public DevToolsExceptionDetails exceptionDetails { get; set; }
    }
}
