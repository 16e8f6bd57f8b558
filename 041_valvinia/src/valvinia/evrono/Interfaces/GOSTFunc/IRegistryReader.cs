/*
 * Returns a string value looked up by a path and a key.
 */
namespace valvinia.evrono.Interfaces.GOSTFunc
{
    public interface IRegistryReader
    {
        string GetValue(string path, string key);
    }
}
