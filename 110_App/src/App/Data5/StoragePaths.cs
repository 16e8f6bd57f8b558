/*
 * Builds the application's folder and file paths by joining AppPaths.BaseDirectory() with segments
 * from StringTable. The config and reports folders sit under GetBaseFolder(), while the templates
 * and export folders sit directly under the base directory. Only strings are combined here; no
 * folder is checked or created.
 */
using System.IO;
using App.Resources;
using Bankruptcy.Core;

namespace App.Data5
{
    public static class StoragePaths
    {
        public static string GetBaseFolder()
        {
            return Path.Combine(AppPaths.BaseDirectory(), StringTable.Czl());
        }

        public static string GetConfigFolder()
        {
            return Path.Combine(GetBaseFolder(), StringTable.CzM());
        }

        public static string GetReportsFolder()
        {
            return Path.Combine(GetBaseFolder(), StringTable.Czm());
        }

        public static string GetTemplatesFolder()
        {
            return Path.Combine(AppPaths.BaseDirectory(), StringTable.CzN());
        }

        public static string GetExportFolder()
        {
            return Path.Combine(AppPaths.BaseDirectory(), StringTable.Czn());
        }

        public static string GetTemplateFilePath()
        {
            return Path.Combine(GetTemplatesFolder(), StringTable.CzO());
        }
    }
}
