/*
 * Exposes a process-wide flag read once, on first access, from the validOnly app setting in the
 * assembly's own config file. A missing file, a missing or blank key, unparsable text and any
 * exception all give true, so only an explicit false turns the flag off.
 */
using System;
using System.Configuration;
using System.IO;
using System.Reflection;

namespace MIRENOR.API
{
    public static class SignatureSettings
    {
        public static Boolean ValidOnly => _validOnly.Value;

        private static Boolean LoadValidOnly()
        {
            try
            {
                String executablePath = Assembly.GetExecutingAssembly().Location;
                // For example "C:\\App\\MIRENOR.API.dll" maps to "C:\\App\\MIRENOR.API.dll.config",
                // which is the DLL's own config and not the host executable's.
                String configPath = executablePath + ".config";

                if (!File.Exists(configPath))
                {
                    return true;
                }

                var fileMap = new ExeConfigurationFileMap { ExeConfigFilename = configPath };
                var config = ConfigurationManager.OpenMappedExeConfiguration(fileMap, ConfigurationUserLevel.None);

                String value = config.AppSettings.Settings["validOnly"]?.Value;

                if (String.IsNullOrWhiteSpace(value))
                {
                    return true;
                }

                // TryParse ignores case, so "False" and "false" both give false, while text such
                // as "no" fails to parse and gives true.
                return !Boolean.TryParse(value, out Boolean result) || result;
            }
            catch
            {
                return true;
            }
        }

        private static readonly Lazy<Boolean> _validOnly = new Lazy<Boolean>(LoadValidOnly);
    }
}
