/*
 * Holds process-wide settings in static properties. The folder paths are worked out once in the
 * static constructor on first access. The two archive options keep their defaults until Program
 * applies the command-line arguments through SetByStartArgs.
 */
using System;
using System.IO;
using System.Text;
using MIRENOR.App.Core.ArgStart;
using MIRENOR.App.Properties;

namespace MIRENOR.App
{
    internal static class Settings
    {
        public static bool CanChangeArchive { get; private set; } = true;
        public static string AppDataFolder { get; private set; }
        public static string WebBrowserCacheRoot { get; private set; }
        public static bool WebBrowserDevToolsEnabled { get; set; }
        public static string WebFormRootHtmlPath { get; private set; }
        public static string TempFolder { get; private set; }
        public static string StartArchivePath { get; private set; }
        public static Encoding ArchiveEncoding { get; private set; } = Encoding.UTF8;

        static Settings()
        {
            // WebBrowserCacheRoot sits inside AppDataFolder, where the log file also lives.
            // Program deletes the cache folder and TempFolder at shutdown, but not AppDataFolder.
            AppDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "EvvoTo\\MIRENOR");
            WebBrowserCacheRoot = Path.Combine(AppDataFolder, "WebViewCache");

            WebFormRootHtmlPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html");
            TempFolder = Path.Combine(Path.GetTempPath(), "mirenor");
            WebBrowserDevToolsEnabled = false;
        }

        /// <summary>
        /// Both values are copied as given, which replaces the CanChangeArchive default of true.
        /// </summary>
        public static void SetByStartArgs(MIRENORStartArgs startArgs)
        {
            StartArchivePath = startArgs.StartArchivePath;
            CanChangeArchive = startArgs.CanChangeArchive;
        }

    }

}
