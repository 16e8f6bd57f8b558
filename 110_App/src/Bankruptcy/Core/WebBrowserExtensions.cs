/*
 * Calls JavaScript functions in a WebBrowser page. Both Invoke methods build a call text from the
 * function name and arguments with ScriptCallFormat and pass it to CallScript. CallScript wraps
 * that text in a prefix and suffix and evaluates it through the page's EvalFunctionName function
 * on the control's thread.
 */
using System;
using App.Resources;

namespace Bankruptcy.Core
{
    public static class WebBrowserExtensions
    {
        public static object InvokeScriptWithArgs(this global::System.Windows.Forms.WebBrowser browser, string functionName, params object[] argObjects)
        {
            try
            {
                string arguments = string.Empty;
                // Each argument becomes Json.NET output followed by ArgumentSeparator; Trim then
                // removes ',' characters from both ends of the joined text.
                foreach (object argument in argObjects)
                {
                    arguments += global::Newtonsoft.Json.JsonConvert.SerializeObject(argument);
                    arguments += StringTable.ArgumentSeparator();
                }
                arguments = arguments.Trim(new char[]
                {
                    ','
                });
                return browser.CallScript(string.Format(StringTable.ScriptCallFormat(), functionName, arguments));
            }
            catch (Exception ex)
            {
                // Callers receive a plain Exception carrying only the inner message, without the
                // original type or stack trace.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Unlike InvokeScriptWithArgs, the arguments are inserted as given, without serialization.
        /// </summary>
        public static void InvokeScriptFormatted(this global::System.Windows.Forms.WebBrowser browser, string functionName, string arguments)
        {
            try
            {
                browser.CallScript(string.Format(StringTable.ScriptCallFormat(), functionName, arguments));
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        public static object CallScript(this global::System.Windows.Forms.WebBrowser browser, string script)
        {
            var state = new ScriptInvokeState();
            state.Browser = browser;
            state.Script = StringTable.ScriptPrefix() + script + StringTable.ScriptSuffix();
            // Control.Invoke runs RunScript on the thread that owns the browser and returns its
            // result, so this can be called from worker threads.
            return state.Browser.Invoke(new Func<object>(state.RunScript));
        }

        private sealed class ScriptInvokeState
        {
            public global::System.Windows.Forms.WebBrowser Browser;

            public string Script;

            public ScriptInvokeState()
            {
            }

            internal object RunScript()
            {
                return this.Browser.Document.InvokeScript(StringTable.EvalFunctionName(), new object[]
                {
                    this.Script
                });
            }
        }
    }
}
