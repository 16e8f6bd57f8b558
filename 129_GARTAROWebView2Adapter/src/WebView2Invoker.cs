using Microsoft.Web.WebView2.WinForms;
using System;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.WebView2Adapter
{
	/// <summary>
	/// Every path returns a task of an empty string instead of throwing when the browser is null,
	/// disposed or not yet initialised.
	/// </summary>
	internal class WebView2Invoker
	{
		#region Методы

		#region internal

		/// <summary>
		/// Вызов обертываемой функции JS (функция вызова функции JavaScript)
		/// </summary>
		/// <param name="browser">Браузер, в котором будет выполняться функция</param>
		/// <param name="functionName">Имя функции, которое следует вызвать</param>
		/// <param name="args">Параметры, передающиеся функции</param>
		/// <returns>Результат выполнения функции</returns>
		internal static Task<string> InvokeScript(WebView2 browser, string functionName, params object[] args)
		{
			if (browser == null) { return Task.FromResult<string>(string.Empty); }

			string javascript = JavascriptCodeHelper.GetJavascriptCode(functionName, args);

			return InvokeScript(browser, javascript);
		}

		/// <summary>
		/// Вызов обертываемой функции JS (функция вызова функции JavaScript)
		/// </summary>
		/// <param name="browser">Браузер, в котором будет выполняться функция</param>
		/// <param name="functionName">Имя функции, которое следует вызвать</param>
		/// <param name="args">Параметры, передающиеся функции</param>
		/// <returns>Результат выполнения функции</returns>
		internal static Task<string> InvokeScriptClear(WebView2 browser, string functionName, params object[] args)
		{
			if (browser == null) { return Task.FromResult<string>(string.Empty); }

			string javascript = JavascriptCodeHelper.GetJavascriptCodeClear(functionName, JavascriptCodeHelper.GetArgsStringClear, args);

			return InvokeScript(browser, javascript);
		}

		/// <summary>
		/// Вызов обертываемой функции JS (функция вызова функции JavaScript)
		/// </summary>
		/// <param name="browser">Браузер, в котором будет выполняться функция</param>
		/// <param name="jsCodeBefore">Код перед вызовом</param>
		/// <param name="functionName">Имя функции, которое следует вызвать</param>
		/// <param name="args">Параметры, передающиеся функции</param>
		/// <returns>Результат выполнения функции</returns>
		internal static Task<string> InvokeScript(WebView2 browser, string jsCodeBefore, string functionName, params object[] args)
		{
			if (browser == null) { return Task.FromResult<string>(string.Empty); }

			// The prefix code and the call are joined with a single space. For example, "a=1;" and
			// "f(2)" give "a=1; f(2)".
			string javascript = string.Format("{0} {1}", jsCodeBefore, JavascriptCodeHelper.GetJavascriptCode(functionName, args));

			return InvokeScript(browser, javascript);
		}

		/// <summary>
		/// Вызов обертываемой функции JS (функция вызова функции JavaScript)
		/// </summary>
		/// <param name="browser">Браузер, в котором будет выполняться функция</param>
		/// <param name="javascript">Вызываемая функция JavaScript</param>
		/// <returns>Результат выполнения функции</returns>
		internal static Task<string> InvokeScript(WebView2 browser, string javascript)
		{
			if (browser == null) { return Task.FromResult<string>(string.Empty); }

			try
			{
				// WebView2 has to be used on the thread that created it, so calls from other
				// threads are marshalled through Invoke.
				if (browser.InvokeRequired)
				{
					var act = new Func<WebView2, string, Task<string>>(InternalInvokeScript);
					if (!browser.IsDisposed)
					{ 
						// Invoke returns the delegate's Task as an object. The script itself
						// finishes later, after Invoke has returned.
						return ConvertToTaskString(browser.Invoke(act, new object[] { browser, javascript }));
					}
				}
				else
				{
					return InternalInvokeScript(browser, javascript);
				}
			}
			catch (ObjectDisposedException) { }

			// Reached when the control is disposed before or during Invoke.
			return Task.FromResult<string>(string.Empty);
		}

		#endregion

		#region private

		/// <summary>
		/// Преобразовать объект к типу Task
		/// </summary>
		/// <param name="oTask">Преобразуемый объект</param>
		/// <returns>Полученный Task</returns>
		private static Task<string> ConvertToTaskString(object oTask)
		{
			// Anything other than a Task of string becomes an empty result.
			if (oTask is Task<string>)
			{
				return oTask as Task<string>;
			}
			else
			{
				return Task.FromResult<string>(string.Empty);
			}
		}


		private async static Task<string> InternalInvokeScript(WebView2 browser, string javascript)
		{
			try
			{
				// CoreWebView2 stays null until initialisation completes. Calling before then
				// yields an empty string, not an exception.
				if (!browser.IsDisposed && browser.IsHandleCreated && browser.CoreWebView2 != null)
				{
					// The result comes back JSON-encoded. A script returning abc yields "\"abc\"",
					// and undefined yields "null", which is different from the empty string used
					// for not run.
					return await browser.CoreWebView2.ExecuteScriptAsync(javascript);
				}
			}
			catch (ObjectDisposedException) { }

			return await Task.FromResult<string>(string.Empty);
		}

		#endregion

		#endregion
	}
}
