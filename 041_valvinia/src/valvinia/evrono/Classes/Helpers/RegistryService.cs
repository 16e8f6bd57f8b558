using Microsoft.Win32;

namespace valvinia.evrono.Classes.Helpers
{
    /// <summary>
    /// Reads the Windows registry (the 32-bit view, where the program's installer writes).
    /// </summary>
    public class RegistryService : IRegistryService
    {
        public string GetStringValue(RegistryHive hive, string subKey, string valueName, string defaultValue = "")
        {
            using (var key = Open(hive, subKey))
                return key?.GetValue(valueName) as string ?? defaultValue;
        }

        public bool KeyExists(RegistryHive hive, string subKey)
        {
            using (var key = Open(hive, subKey))
                return key != null;
        }

        private static RegistryKey Open(RegistryHive hive, string subKey)
        {
            var root = hive == RegistryHive.LocalMachine ? Microsoft.Win32.RegistryHive.LocalMachine
                : hive == RegistryHive.CurrentUser ? Microsoft.Win32.RegistryHive.CurrentUser
                : Microsoft.Win32.RegistryHive.ClassesRoot;
            using (var baseKey = RegistryKey.OpenBaseKey(root, RegistryView.Registry32))
                return baseKey.OpenSubKey(subKey);
        }
    }
}
