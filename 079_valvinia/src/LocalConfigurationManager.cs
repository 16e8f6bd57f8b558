/*
 * Serves application settings through a swappable delegate that defaults to the configuration
 * file's appSettings section.
 */
using System;
using System.Collections.Specialized;
using System.Configuration;

namespace valvinia
{
    public static class LocalConfigurationManager
    {
        public static NameValueCollection AppSettings 
        {
            get 
            {
                return get_settings();
            } 
        }
        /// <summary>
        /// Public and writable, so assigning another function changes what every later AppSettings
        /// read returns.
        /// </summary>
        public static Func<NameValueCollection> get_settings = ()=>{return System.Configuration.ConfigurationManager.AppSettings;};
    }
}
