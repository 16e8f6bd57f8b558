/*
 * Holds an error's description and value, nested inside exception details.
 */
namespace qualavik.obledor.WebView2Adapter.DevToolsModels
{
    internal class DevToolsErrorMessage
    {
        public string description { get; set; }
        public string value { get; set; }
    }
}
