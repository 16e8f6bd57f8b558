/*
 * Receives an IWebResourceHost once that host is ready for use.
 */
namespace GARTARO.WebView2Adapter
{
    public interface IWebResourceClient
    {
        void OnWebResourceHostReady(IWebResourceHost host);
    }
}
