/*
 * Every read of AppSettings calls get_settings. Replacing that public delegate redirects all
 * readers away from ConfigurationManager.AppSettings.
 */
using System;
using System.Collections.Specialized;
using System.Configuration;

namespace valvinia
{
    public static class LocalConfigurationManager
    {
        public static NameValueCollection AppSettings { get { return get_settings.Invoke(); } }
        public static Func<NameValueCollection> get_settings = () => { return ConfigurationManager.AppSettings; };

    }
}
