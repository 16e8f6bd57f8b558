/*
 * Supplies names and path pieces from StringTable that StorageHelper builds storage paths from.
 * Base entries are joined under GetBaseFolder and data entries under GetDataFolder, and
 * StorageHelper uses these as folder names below a client's document folder. The other getters
 * return single names that StorageHelper places directly under that folder.
 */
namespace Persistence
{
    using App.Resources;
    
    public class LocalizedPaths
    { 
        /// <summary>
        /// Calling string.Format with no arguments returns the table text with doubled braces
        /// collapsed to single ones. A placeholder in the text would make it throw FormatException.
        /// </summary>
        public static string GetHeaderText() { return string.Format(StringTable.LocalText432()); }
        public static string GetFooterText() { return string.Format(StringTable.aKn()); }
        public static string GetBaseFolder() { return string.Format(StringTable.LocalText442()); }
        /// <summary>
        /// Path.Combine returns the second part alone when that part is rooted, so the base folder
        /// only prefixes relative table entries.
        /// </summary>
        public static string GetBaseLogFile() { return System.IO.Path.Combine(GetBaseFolder(), StringTable.aKe()); }
        public static string GetBaseIndexFile() { return System.IO.Path.Combine(GetBaseFolder(), StringTable.aKE()); }
        public static string GetBaseCacheFile() { return System.IO.Path.Combine(GetBaseFolder(), StringTable.aKF()); }
        /// <summary>
        /// The data getters follow the same pattern as the base ones, but they are rooted at
        /// GetDataFolder.
        /// </summary>
        public static string GetDataFolder() { return string.Format(StringTable.aKf()); }
        public static string GetDataIndexFile() { return System.IO.Path.Combine(GetDataFolder(), StringTable.aKG()); }
        public static string GetDataLogFile() { return System.IO.Path.Combine(GetDataFolder(), StringTable.aKg()); }
        public static string GetDataCacheFile() { return System.IO.Path.Combine(GetDataFolder(), StringTable.aKH()); }
        public static string GetDataTempFile() { return System.IO.Path.Combine(GetDataFolder(), StringTable.aKh()); }
        public static string GetDataTempIndexFile() { return System.IO.Path.Combine(GetDataFolder(), StringTable.aKI()); }
        public static string GetCaptionText() { return string.Format(StringTable.aKk()); }
        public static string GetDescriptionText() { return string.Format(StringTable.aKL()); }
        public static string GetErrorText() { return string.Format(StringTable.CIQ()); }
        public static string GetWarningText() { return string.Format(StringTable.CIp()); }
        public static string GetLabelText() { return string.Format(StringTable.aKM()); }
        public static string GetPrefixText() { return string.Format(StringTable.CXK()); }
    }
}
