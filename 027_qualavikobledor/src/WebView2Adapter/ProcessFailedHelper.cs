/*
 * Turns the two WebView2 process-failure enums, the failure reason and the kind of failed process,
 * into fixed Russian text for display. The two static methods share no state and do not depend on
 * each other. Each is a single switch with a default branch, so an unlisted value yields generic
 * text and never throws. With no access modifier, the class is internal to this assembly.
 */
using Microsoft.Web.WebView2.Core;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Класс с вспомогательными методами для события ошибки ProcessFailed WebView2.
    /// </summary>
    class ProcessFailedHelper
    {
        /// <summary>
        /// Преобразовать значение типа CoreWebView2ProcessFailedReason в строку.
        /// </summary>
        /// <param name="reason">Значение типа CoreWebView2ProcessFailedReason.</param>
        /// <returns>Строка, дающая описание CoreWebView2ProcessFailedReason.</returns>
        public static string GetErrorReason(CoreWebView2ProcessFailedReason reason)
        {
            // Each case returns at once, so there is no fall-through and the case order does not
            // matter.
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

                // This default also catches an integer cast to the enum that matches no named
                // member.
                default:
                    return "Неизвестная причина ошибки";
            }
        }

        /// <summary>
        /// Преобразовать значение типа CoreWebView2ProcessFailedKind в строку.
        /// </summary>
        /// <param name="processFailedKind">Значение типа CoreWebView2ProcessFailedKind.</param>
        /// <returns>Строка, дающая описание CoreWebView2ProcessFailedKind.</returns>
        public static string GetProcessFailedKind(CoreWebView2ProcessFailedKind processFailedKind)
        {
            // A process kind maps to what stopped. For example, FrameRenderProcessExited reports a
            // failed subframe rather than the whole page.
            switch (processFailedKind)
            {
                case CoreWebView2ProcessFailedKind.BrowserProcessExited:
                    return "Процесс веб-браузера был завершён.";

                case CoreWebView2ProcessFailedKind.FrameRenderProcessExited:
                    return "Субфрейм на странице завершился с ошибкой.";

                // An unresponsive page arrives here as a process kind, separate from the
                // Unresponsive reason mapped by GetErrorReason.
                case CoreWebView2ProcessFailedKind.RenderProcessUnresponsive:
                    return "Страница зависла или не отвечает.";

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

                // This default text is identical to the one in GetErrorReason, so the string alone
                // does not show which enum was unrecognised.
                default:
                    return "Неизвестная причина ошибки";
            }
        }
    }
}
