/*
 * Computes a 32-bit FNV-1a hash over a string's UTF-16 chars; null yields 0.
 */
namespace App.Calendar2
{
    /// <summary>
    /// Класс, содержащий ряд функций-утилит.
    /// </summary>
    internal sealed class Fnv1aHasher2
    {
        internal static uint ComputeHash(string text)
        {
            uint hash = default(uint);
            if (text != null)
            {
                hash = 2166136261;
                for (int index = 0; index < text.Length; index++)
                {
                    // Each char is XORed in, then multiplied by the prime with 32-bit wraparound;
                    // for example, "a" gives 0xE40C292C.
                    hash = (text[index] ^ hash) * 16777619;
                }
            }
            return hash;
        }
    }
}
