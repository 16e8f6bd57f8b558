/*
 * Provides the validOnly flag that controls certificate filtering. It is read once from the
 * executing assembly's own .config file, and true is used whenever the file, the key or a parsable
 * value is missing.
 */
using System;
using System.Configuration;
using System.IO;
using System.Reflection;

namespace MIRENOR.API
{
    public static class SignatureSettings
    {
        /// <summary>
        /// Lazy loads the flag on first access and caches it for the rest of the process, so later
        /// changes to the config file are not picked up.
        /// </summary>
        private static readonly Lazy<bool> _validOnly = new Lazy<bool>(LoadValidOnly);

        public static bool ValidOnly => _validOnly.Value;

        private static bool LoadValidOnly()
        {
            try
            {
                // The config file sits next to the assembly under the name "<assembly
                // file>.config".
                string configPath = Assembly.GetExecutingAssembly().Location + ".config";
                if (!File.Exists(configPath)) return true; // дефолт

                var map = new ExeConfigurationFileMap { ExeConfigFilename = configPath };
                var cfg = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None);
                var val = cfg.AppSettings.Settings["validOnly"]?.Value;

                if (string.IsNullOrWhiteSpace(val)) return true;

                // "false" gives false and "true" gives true. An unparsable value such as "abc"
                // falls back to true.
                return !bool.TryParse(val, out var b) || b; // по умолчанию true
            }
            catch { return true; }
        }
    }
}
