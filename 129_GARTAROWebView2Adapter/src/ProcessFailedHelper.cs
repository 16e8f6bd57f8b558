/*
 * Turns WebView2 process-failure data into Russian text for display: one static method maps a
 * failure reason, the other a failure kind, each through a switch that returns a fixed string.
 * Neither keeps state, so they can be called in any order.
 */
using Microsoft.Web.WebView2.Core;

namespace GARTARO.WebView2Adapter
{
    /// <summary>
    /// Вспомогательный класс для обработки ошибок в процессе работы WebView2
    /// </summary>
    /// <remarks>Русификация сообщений об ошибках</remarks>
    internal class ProcessFailedHelper
    {
        /// <summary>
        /// Получить описание причины ошибки
        /// </summary>
        /// <param name="reason">Причина ошибки</param>
        public static string GetErrorReason(CoreWebView2ProcessFailedReason reason)
        {
            // Each listed reason returns its own phrase, and no case falls through to another, so
            // a new reason needs its own case here or it ends up in the default.
            switch (reason)
            {
                case CoreWebView2ProcessFailedReason.Unexpected:
                    return "Непредвиденная ошибка";
                case CoreWebView2ProcessFailedReason.OutOfMemory:
                    return "Ошибка нехватки памяти";
                case CoreWebView2ProcessFailedReason.ProfileDeleted:
                    return "Настройки профиля пользователя были удалены";
                case CoreWebView2ProcessFailedReason.Terminated:
                    return "Процесс был завершён принудительно";
                case CoreWebView2ProcessFailedReason.LaunchFailed:
                    return "Процесс не удалось запустить";
                case CoreWebView2ProcessFailedReason.Crashed:
                    return "Процесс был завершён из-за внутренней ошибки";
                case CoreWebView2ProcessFailedReason.Unresponsive:
                    return "Процесс завис или долго не отвечал";
                // Catches any value without a case, including an integer cast to the enum outside
                // its named members, so the method never throws and never returns null.
                default:
                    return "Неизвестная причина ошибки";
            }
        }
        /// <summary>
        /// Получить описание типа ошибки
        /// </summary>
        /// <param name="processFailedKind">Тип ошибки</param>
        public static string GetProcessFailedKind(CoreWebView2ProcessFailedKind processFailedKind)
        {
            // Same pattern as GetErrorReason: one fixed phrase per named kind, with unmatched
            // values going to the default.
            switch (processFailedKind)
            {
                case CoreWebView2ProcessFailedKind.BrowserProcessExited:
                    return "Процесс веб-браузера был завершён.";
                case CoreWebView2ProcessFailedKind.FrameRenderProcessExited:
                    return "Субфрейм на странице завершился с ошибкой.";
                case CoreWebView2ProcessFailedKind.RenderProcessUnresponsive:
                    return "Страница зависла или не отвечает.";
                // The two PPAPI kinds differ: this case is the broker process, and the next one is
                // the plugin process itself.
                case CoreWebView2ProcessFailedKind.PpapiBrokerProcessExited:
                    return "Процесс провайдера PPAPI плагина завершился с ошибкой";
                case CoreWebView2ProcessFailedKind.PpapiPluginProcessExited:
                    return "Процесс PPAPI плагина завершился с ошибкой";
                case CoreWebView2ProcessFailedKind.RenderProcessExited:
                    return "Процесс отрисовки веб-страницы завершился с ошибкой";
                case CoreWebView2ProcessFailedKind.SandboxHelperProcessExited:
                    return "Процесс песочницы завершился с ошибкой";
                case CoreWebView2ProcessFailedKind.UnknownProcessExited:
                    return "Неизвестный процесс завершился неожиданно";
                case CoreWebView2ProcessFailedKind.UtilityProcessExited:
                    return "Вспомогательный завершился с ошибкой";
                // This text is the same as the default in GetErrorReason, so when a caller shows
                // both strings, this one alone does not tell which of the two values was unknown.
                default:
                    return "Неизвестная причина ошибки";
            }
        }
    }
}
