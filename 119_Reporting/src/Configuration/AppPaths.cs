/*
 * Resolves the install root from the machine registry, plus the database file and the FMPATH
 * folder, each of which prefers a tag in a per-user XML settings file under APPDATA. Without a tag
 * value, the database falls back to ama.mdb in Public Documents if that file exists, else to
 * ama.mdb under the install root, and FMPATH falls back to the folder containing amadb.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Xml;

namespace Configuration
{
    public class AppPaths
    {
        public string amapath
        {
            get
            {
                // When the key exists but has no InstallRoot value, the string.Empty default is
                // returned.
                return Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\ZALDADEX\\Помощник Арбитражного Управляющего\\1.0\\", "InstallRoot", string.Empty).ToString();
            }
        }


        public string amadb
        {
            get
            {
                string setting = ReadSetting("DBPATH");
                if (!string.IsNullOrEmpty(setting))
                {
                    return setting;
                }
                return DefaultDatabasePath();
            }
        }

        public string amafm
        {
            get
            {
                string setting = ReadSetting("FMPATH");
                if (!string.IsNullOrEmpty(setting))
                {
                    return setting;
                }
                return this.DatabaseDirectory();
            }
        }

        private string ReadSetting(string tagname)
        {
            string filename = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo\\AMA\\settings.config");
            XmlDocument xmlDocument = new XmlDocument();
            xmlDocument.Load(filename);
            // Only the first matching element counts; the file is reloaded on every call, and a
            // missing or malformed file makes Load throw to the caller.
            XmlNode node = xmlDocument.GetElementsByTagName(tagname).Item(0);
            return node != null ? node.InnerText : string.Empty;
        }

        private string DefaultDatabasePath()
        {
            string filename = Path.Combine(Environment.GetEnvironmentVariable("PUBLIC"), "Documents\\LORDATEC\\ama.mdb");
            if (File.Exists(filename))
            {
                return filename;
            }
            return Path.Combine(amapath, "ama.mdb");
        }

        private string DatabaseDirectory()
        {
            // For an amadb of C:\Data\ama.mdb this yields C:\Data.
            return Directory.GetParent(this.amadb).FullName;
        }
    }
}
