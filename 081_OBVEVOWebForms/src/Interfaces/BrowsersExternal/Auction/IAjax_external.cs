/*
 * Declares a debug log call and a request call whose result goes to a global script function named
 * by the caller.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction
{
    public interface IAjax_external
    {
        void write_to_log(string debugMessage);

        void ajax(string key, string http_method, string url, string post_data, string callback_global_javascript_function_name);
    }
}
