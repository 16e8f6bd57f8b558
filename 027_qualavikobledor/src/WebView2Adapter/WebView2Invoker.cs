/*
 * Runs JavaScript in a WebView2 control and returns the script result as a task. The two overloads
 * that take a function name build the code through JavascriptCodeHelper and forward it to the
 * overload that takes raw code. That overload moves the call onto the control's thread when
 * needed, and InternalInvokeScript runs it through CoreWebView2.ExecuteScriptAsync. A null,
 * disposed or uninitialised browser yields a completed task holding an empty string instead of an
 * exception.
 */
using Microsoft.Web.WebView2.WinForms;
using System;
using System.Threading.Tasks;

namespace qualavik.obledor.WebView2Adapter
{
    /// <summary>
    /// Обертка для вызова WebView2Adapter!
    /// </summary>
    internal class WebView2Invoker
    {
        /// <summary>
        /// Запуск скрипта в браузере.
        /// </summary>
        /// <param name="browser">бразуер.</param>
        /// <param name="functionName">название скрипта.</param>
        /// <param name="args">аргументы.</param>
        /// <returns>Асинхронная задача.</returns>
        internal static Task<string> InvokeScript(WebView2 browser, string functionName, params object[] args)
        {
            if (browser == null)
            {
                return Task.FromResult(string.Empty);
            }

            string jsCode = JavascriptCodeHelper.GetJavascriptCode(functionName, args);
            return InvokeScript(browser, jsCode);
        }

        /// <summary>
        /// Запуск скрипта в браузере с предварительной инициализацией.
        /// </summary>
        /// <param name="browser">бразуер.</param>
        /// <param name="jsCodeBefore">код.</param>
        /// <param name="functionName">название скрипта.</param>
        /// <param name="args">аргументы.</param>
        /// <returns>Асинхронная задача.</returns>
        internal static Task<string> InvokeScript(WebView2 browser, string jsCodeBefore, string functionName,
            params object[] args)
        {
            if (browser == null)
            {
                return Task.FromResult(string.Empty);
            }

            string jsCodeFunction = JavascriptCodeHelper.GetJavascriptCode(functionName, args);
            // The prefix code and the generated call are joined by one space: "a=1;" and call C
            // give "a=1; C".
            string jsCode = string.Format("{0} {1}", jsCodeBefore, jsCodeFunction);

            return InvokeScript(browser, jsCode);
        }

        /// <summary>
        /// Запуск скрипта в браузере.
        /// </summary>
        /// <param name="browser">бразуер.</param>
        /// <param name="javascript">код.</param>
        /// <returns>Асинхронная задача.</returns>
        internal static Task<string> InvokeScript(WebView2 browser, string javascript)
        {
            if (browser == null)
            {
                return Task.FromResult(string.Empty);
            }

            try
            {
                // CoreWebView2 must be used on the thread that created the control, so calls from
                // other threads go through Invoke.
                if (browser.InvokeRequired)
                {
                    Func<WebView2, string, Task<string>> d = InternalInvokeScript;
                        // Invoke runs the delegate synchronously on the UI thread and returns the
                        // Task it produced as an object, which ConvertToTaskString casts back.
                        return !browser.IsDisposed ? ConvertToTaskString(browser.Invoke(d, browser, javascript)) : Task.FromResult(string.Empty);
                }

                    return  InternalInvokeScript(browser, javascript);
            }
            catch (ObjectDisposedException)
            {
                
            }

            return Task.FromResult(string.Empty);
        }
        /// <summary>
        /// A null result or any object that is not a Task&lt;string&gt; becomes a completed task
        /// with an empty string.
        /// </summary>
        private static Task<string> ConvertToTaskString(Object oTask)
        {
            if (oTask is Task<string>)
            {
                return oTask as Task<string>;
            }

            return Task.FromResult(string.Empty);
        }

        /// <summary>
        /// Внутренних метод выполнения скрипта по контролу браузера.
        /// </summary>
        /// <param name="browser">браузер.</param>
        /// <param name="javascript">код.</param>
        /// <returns>Асинхронная задача.</returns>
        private static async Task<string> InternalInvokeScript(WebView2 browser, string javascript)
        {
            try
            {
                // CoreWebView2 stays null until the control's initialisation finishes, and the
                // handle must exist; otherwise nothing runs.
                if (!browser.IsDisposed && browser.IsHandleCreated && browser.CoreWebView2 != null)
                {
                    // ExecuteScriptAsync returns the script's value encoded as JSON, so strings
                    // come back quoted and undefined comes back as "null".
                    return await browser.CoreWebView2.ExecuteScriptAsync(javascript);
                }
            }
            catch (ObjectDisposedException)
            {
                
            }

            return await Task.FromResult(string.Empty);
        }
    }
}
