/*
 * Adds web resource request handlers by URI pattern; removal matches on the handler delegate
 * alone.
 */
using System;

namespace GARTARO.WebView2Adapter
{
    public interface IWebResourceHost
    {
        void AddWebResourceHandler(string uriPattern, EventHandler<WebResourceRequestedEventArgs> handler);
        void RemoveWebResourceHandler(EventHandler<WebResourceRequestedEventArgs> handler);
    }
}
