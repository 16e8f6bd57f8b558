/*
 * Holds two writable, process-wide settings set by the static constructor: a cache folder under
 * the user's roaming application-data directory, and a flag that starts false.
 */
using System;
using System.IO;

namespace MIRENOR.API
{
    public static class WebBrowserSettings
    {
        static WebBrowserSettings()
        {
            UserCacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\MIRENOR\WebViewCache\");

            WebBrowserDevToolsEnabled = false;
        }

        public static String UserCacheFolder { set; get; }

        public static Boolean WebBrowserDevToolsEnabled { set; get; }
    }
}
