/*
 * Runs JavaScript in a WinForms WebBrowser page. The argument overload serializes each argument to
 * JSON, builds a `return f(a,b);` call and passes it to the single-string overload. That overload
 * wraps the text in a strict-mode function, evaluates it through the document's eval and returns
 * the result.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;

namespace OBVEVO.WebForms.Browsers
{
    public static class BrowserExtension
    {
        public static object InvokeScript(this WebBrowser browser, string function, params object[] argObjects)
        {
            try
            {
                string argsString = String.Empty;
                foreach (var obj in argObjects)
                {
                    argsString += JsonConvert.SerializeObject(obj);
                    argsString += ",";
                }

                // Drops the comma left after the last argument: arguments 1 and "a" give `1,"a",`
                // and then `1,"a"`. With no arguments the call becomes f().
                argsString = argsString.Trim(',');

                var value = String.Format("{0}({1});", function, argsString);
                return browser.InvokeScript(String.Format("return {0}({1});", function, argsString));
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        public static void InvokeVoidScript(this WebBrowser browser, string function,string args)
        {
            try
            {
                browser.InvokeScript(String.Format("{0}({1});", function, args));
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        public static object InvokeScript(this WebBrowser browser, string script)
        {
            string selfExecutingScript = "(function () { 'use strict'; function execute() { " + script + " } return execute(); }());";
            // browser.Invoke runs the eval on the thread that owns the control, so callers on
            // other threads still reach the document safely through the UI thread.
            Func<object> method = () => browser.Document.InvokeScript("eval", new object[] { selfExecutingScript });
            return browser.Invoke(method);
        }
    }
}
