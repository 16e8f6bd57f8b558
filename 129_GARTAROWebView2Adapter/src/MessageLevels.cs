/*
 * Severities that the DevTools level strings "log", "warning", "error" and "verbose" map to.
 */
namespace GARTARO.WebView2Adapter
{
    // Уровни сообщений
    public enum MessageLevels
    {
        Log,
        Warning,
        Error,
        Verbose
    }
}
