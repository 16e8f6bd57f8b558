using System;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using log4net;

namespace OBVEVO.SharpUtils;

/// <summary>
/// One ajax call of a page (ICloud's IExternal…AjaxHelper.ajax(options)): the script's options
/// object gives url, type (GET unless given) and data; the request runs in the background, and the
/// options' success(text) or error(status, text) is called back on the browser's thread.
/// </summary>
internal static class AjaxRequest
{
    private static readonly ILog Log = LogManager.GetLogger(typeof(AjaxRequest));

    public static void Send(WebBrowser browser, object options)
    {
        string url = Convert.ToString(GetOption(options, "url"));
        string type = Convert.ToString(GetOption(options, "type"));
        string data = GetOption(options, "data") as string;
        if (string.IsNullOrEmpty(type)) type = "GET";

        Task.Run(() =>
        {
            using (var client = new WebClient { Encoding = Encoding.UTF8 })
            {
                return string.Equals(type, "GET", StringComparison.OrdinalIgnoreCase)
                    ? client.DownloadString(url)
                    : client.UploadString(url, type.ToUpperInvariant(), data ?? string.Empty);
            }
        }).ContinueWith(t =>
        {
            object[] args;
            string callback;
            if (t.IsFaulted)
            {
                Exception ex = t.Exception.GetBaseException();
                Log.Error("ajax " + url, ex);
                var response = (ex as WebException)?.Response as HttpWebResponse;
                callback = "error";
                args = new object[] { response != null ? (int)response.StatusCode : 0, ex.Message };
            }
            else
            {
                callback = "success";
                args = new object[] { t.Result };
            }
            browser.BeginInvoke(new MethodInvoker(() => CallBack(options, callback, args)));
        });
    }

    private static object GetOption(object options, string name)
    {
        try
        {
            return options.GetType().InvokeMember(name, BindingFlags.GetProperty, null, options, null);
        }
        catch (Exception)
        {
            // The script left the option out.
            return null;
        }
    }

    private static void CallBack(object options, string name, object[] args)
    {
        if (GetOption(options, name) == null) return;
        options.GetType().InvokeMember(name, BindingFlags.InvokeMethod, null, options, args);
    }
}
