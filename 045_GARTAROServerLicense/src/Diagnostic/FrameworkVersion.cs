/*
 * Finds the newest installed .NET Framework by reading the 32-bit view of
 * HKLM\SOFTWARE\Microsoft\NET Framework Setup\NDP. GetLatestInstalledVersion first maps the
 * v4\Full Release value through CheckKeys. Only when that yields nothing does IsFramework rank the
 * names produced by GetFxInstallations against OrderedListOfVersions. The registry iterator is
 * lazy, so its exceptions surface inside the try of GetLatestInstalledVersion, which logs them and
 * returns an empty string.
 */
using log4net;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.ServerLicense.Diagnostic
{
    public class FrameworkVersion
    {
        private static readonly ILog logger = LogManager.GetLogger(typeof(FrameworkVersion));
        /// <summary>
        /// Yields each NDP subkey name that starts with "v", with the "v" trimmed ("v3.5" gives
        /// "3.5"), when its Install value is "1". A key without a Version value is also checked
        /// subkey by subkey, so one name can be yielded more than once. "v4" is skipped here
        /// because GetLatestInstalledVersion reads v4\Full directly.
        /// </summary>
        IEnumerable<string> GetFxInstallations()
        {
            var key = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\");
            var versionNames = key.GetSubKeyNames();

            for (int i = 0; i < versionNames.Length; i++)
            {
                var versionName = versionNames[i];
                if (versionName == "v4")
                {
                    continue;
                }
                if (versionName.StartsWith("v"))
                {
                    var versionKey = key.OpenSubKey(versionName);
                    var version = (string)versionKey.GetValue("Version", "");
                    var sp = versionKey.GetValue("SP", "")?.ToString() ?? "";
                    var install = versionKey.GetValue("Install", "").ToString();
                    if (install == "1")
                    {
                        yield return versionName.TrimStart('v');
                    }

                    if (string.IsNullOrEmpty(version))
                    {
                        foreach (string subKeyName in versionKey.GetSubKeyNames())
                        {
                            RegistryKey subKey = versionKey.OpenSubKey(subKeyName);
                            install = subKey.GetValue("Install", "").ToString();
                            if (install == "1")
                            {
                                yield return versionName.TrimStart('v');
                                continue;
                            }
                        }
                    }

                }
            }
        }

        public string GetLatestInstalledVersion()
        {
            try
            {
                string installedVersion = "";

                using (RegistryKey baseKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\"))
                {
                    if (baseKey != null)
                    {
                        if (baseKey.GetValue("Release") != null)
                        {
                            // The cast needs a DWORD value; a value of any other type throws and
                            // lands in the catch.
                            installedVersion = CheckKeys((int)baseKey.GetValue("Release"));
                        }
                    }
                }
                // An empty result means that v4\Full or its Release value is missing, or that the
                // value is below every CheckKeys threshold.
                if (!string.IsNullOrEmpty(installedVersion)) return installedVersion;
                return IsFramework();
            }
            catch(Exception exc){
                logger.ErrorFormat("Ошибка при определении версии .NET Framework: {0}", exc.Message);
                return string.Empty;
            }
        }

        /// <summary>
        /// Tests the thresholds from the highest down and keeps the first one met. For example,
        /// 461814 fails 528040 but passes 461808, giving "4.7.2". Any value below 378389 gives an
        /// empty string.
        /// </summary>
        private static string CheckKeys(int releaseVersion)
        {
            var installedVersion = string.Empty;
            if (releaseVersion >= 528040)
            {
                installedVersion = "4.8 or later";
            }
            else if (releaseVersion >= 461808)
            {
                installedVersion = "4.7.2";
            }
            else if (releaseVersion >= 461308)
            {
                installedVersion = "4.7.1";
            }
            else if (releaseVersion >= 460798)
            {
                installedVersion = "4.7";
            }
            else if (releaseVersion >= 394802)
            {
                installedVersion = "4.6.2";
            }
            else if (releaseVersion >= 394254)
            {
                installedVersion = "4.6.1";
            }
            else if (releaseVersion >= 393295)
            {
                installedVersion = "4.6";
            }
            else if (releaseVersion >= 379893)
            {
                installedVersion = "4.5.2";
            }
            else if (releaseVersion >= 378675)
            {
                installedVersion = "4.5.1";
            }
            else if (releaseVersion >= 378389)
            {
                installedVersion = "4.5";
            }

            return installedVersion;
        }

        /// <summary>
        /// Keeps the highest rank among the yielded names. A name not in the table gets
        /// FirstOrDefault's default key 0. If no name matches, rank 0 is not a key and the result
        /// is empty. Example: "2.0.50727" and "4.0" give ranks 2 and 5, so the result is "4.0".
        /// </summary>
        private string IsFramework()
        {
            int check_45 = 0;
            foreach (string version in GetFxInstallations())
            {
                int CurValue = OrderedListOfVersions.FirstOrDefault(z => z.Value == version).Key;
                if (CurValue > check_45)
                {
                    check_45 = CurValue;
                }
            }

            if (!OrderedListOfVersions.ContainsKey(check_45)) return string.Empty;
            return OrderedListOfVersions[check_45];

        }

        /// <summary>
        /// Упорядоченный список версий
        /// </summary>
        private Dictionary<int, string> OrderedListOfVersions
        {
            // Each read builds a new dictionary. The keys rise with the version, which is what the
            // maximum taken in IsFramework relies on.
            get
            {
                return new Dictionary<int, string>()
                    {
                        { 1, "1.1.4322"},
                        { 2, "2.0.50727"},
                        { 3, "3.0"},
                        { 4, "3.5"},
                        { 5, "4.0"},
                        { 6, "4.5"},
                        { 7, "4.5.1"},
                        { 8, "4.5.2"},
                        { 9, "4.6"},
                        { 10, "4.6.1"},
                        { 11, "4.6.2"},
                        { 12, "4.7"},
                        { 13, "4.7.1"},
                        { 14, "4.7.2"},
                        { 15, "4.8"}
                    };
            }
        }
    }
}
