/*
 * Holds the application's two path settings and persists them as XML in a fixed file under the
 * roaming application-data folder. Load reads that file once and caches the result in a static
 * field, so later calls return the same object; when no file exists it supplies a default database
 * path relative to the program folder. Store writes the instance it is called on back to that
 * file.
 */
using Org.BouncyCastle.Ocsp;
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using log4net;

namespace jalrotra
{
    public class Settings
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Settings));

        public string path_to_mdb;
        public string path_to_exchange;

        private static readonly XmlSerializer xml_serializer = new XmlSerializer(typeof(Settings));
        private static Settings m_Instance = null;

        public void Store()
        {
            string fpath = prep_fpath();
            // Creates the settings folder on first save, which StreamWriter needs in order to open
            // the file.
            Directory.CreateDirectory(Path.GetDirectoryName(fpath));
            using (StreamWriter writer = new StreamWriter(fpath))
            {
                xml_serializer.Serialize(writer, this);
            }
        }

        public static Settings Load()
        {
            if (m_Instance == null)
            {
                string fpath = prep_fpath();
                log.Error("Settings.Load from " + fpath);
                if (File.Exists(fpath))
                {
                    log.Error("Settings.Load settings exists");
                    using (StreamReader reader = new StreamReader(fpath))
                    {
                        Settings loaded = (Settings)xml_serializer.Deserialize(reader);
                        // Expands the ${APPDATA} placeholder in the loaded paths; for example,
                        // ${APPDATA}\db.mdb becomes the roaming folder followed by \db.mdb.
                        loaded.fix_path();     
                        log.Error("path to mdb:" + loaded.path_to_mdb);
                        m_Instance = loaded;
                    }
                }
                else
                {
                    log.Error("Settings.Load settings does not exist");
                    string path_evrono = Application.StartupPath;
                    // The default database path is three levels above the executable folder, in a
                    // data subfolder; it is not written to disk until Store is called.
                    m_Instance = new Settings { path_to_mdb = Path.Combine(path_evrono, @"..\..\..\data\jalrotra.mdb") };
                }
            }
            return m_Instance;
        }
        private void fix_path() {
            string path_to_appdata = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);           
            path_to_mdb = path_to_mdb.Replace("${APPDATA}", path_to_appdata);
            // path_to_exchange is optional and is only expanded when set.
            if (!String.IsNullOrEmpty(path_to_exchange)) {
                path_to_exchange = path_to_exchange.Replace("${APPDATA}", path_to_appdata);
            }
        }
        private static string prep_fpath() {
            string folderPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
            // The settings file location under the roaming application-data folder is fixed; Store
            // creates this folder if it does not exist.
            return Path.Combine(folderPath, @"EvvoTo\evrono\settings.xml");
        }
    }
}
