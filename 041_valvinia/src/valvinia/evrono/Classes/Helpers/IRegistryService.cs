/*
 * Reads string values from, and checks key existence in, the Windows registry, choosing the hive
 * through the RegistryHive enum below.
 */
namespace valvinia.evrono.Classes.Helpers
{
    /// <summary>
    /// Чтение значений реестра Windows
    /// </summary>
    public interface IRegistryService
    {
        string GetStringValue(RegistryHive hive, string subKey, string valueName, string defaultValue = "");
        bool KeyExists(RegistryHive hive, string subKey);
    }

    public enum RegistryHive
    {
        LocalMachine,
        CurrentUser,
        ClassesRoot
    }
}
