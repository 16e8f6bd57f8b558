/*
 * Builds the application's settings once. It copies appSettings from the application config file,
 * then overlays values from a JSON profile in the user's roaming application-data folder, and a
 * profile entry replaces a config entry with the same key. The profile dictionary can also be set
 * directly through amap_AppSettings; if that happens before the first AppSettings read, the file
 * is not read. The merged collection is cached, so later profile changes are not seen.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Web.Script.Serialization;

namespace gartaro
{
    public static class ConfigurationManager
    {
        public class pauProfile
        {
            public Dictionary<string,string> AppSettings;
        }

        private static readonly ILog log = LogManager.GetLogger(typeof(ConfigurationManager));

        private static Dictionary<string, string> _amap_options = null;

        public static Dictionary<string, string> amap_AppSettings { set { _amap_options = value; } }

        public static void safe_read_amap_AppSettings()
        {
            // If the file is missing, the field stays null, so the next call checks the file
            // again.
            if(_amap_options == null)
            {
                try
                {
                    var r = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\AMA\pauProfile.txt");
                    if(File.Exists(r))
                    {
                        var contents = File.ReadAllText(r);
                        var serializer = new JavaScriptSerializer();
                        // A profile with no AppSettings member yields null, so nothing is
                        // overlaid.
                        _amap_options = serializer.Deserialize<pauProfile>(contents).AppSettings;
                    }
                }
                catch (Exception e)
                {
                    // A read or JSON parse failure is only logged, and the config-file settings
                    // are used alone.
                    log.Error("can not read pauProfile", e);
                }
            }
        }

        private static NameValueCollection _settings = null;

        public static NameValueCollection AppSettings
        {
            get
            {
                if (_settings == null)
                {
                    _settings = new NameValueCollection(System.Configuration.ConfigurationManager.AppSettings);
                    safe_read_amap_AppSettings();
                    if(_amap_options != null) {
                        foreach (var x in _amap_options)
                        {
                            // The indexer setter replaces every existing value for the key, or
                            // adds the key if it is absent.
                            _settings[x.Key] = x.Value;
                        }
                    }
                }
                return _settings;
            }
        }

    }
}
