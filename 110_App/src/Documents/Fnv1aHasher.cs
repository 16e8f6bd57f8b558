/*
 * Computes a 32-bit FNV-1a style hash of a string by XORing each UTF-16 char into a running value
 * and then multiplying.
 */
namespace Documents
{
    /// <summary>
    /// Вычисление хеша FNV-1a для строки; для null возвращает 0
    /// </summary>
    internal sealed class Fnv1aHasher
    {
        internal static uint ComputeHash(string source)
        {
            const uint Prime = 16777619u;
            // Null keeps 0, so it hashes differently from the empty string, which returns the seed
            // set below.
            uint num = 0u;
            if (source != null)
            {
                num = 2166136261u;
                for (int i = 0; i < source.Length; i++)
                {
                    num = (source[i] ^ num) * Prime;
                }
            }
            return num;
        }
    }
}
