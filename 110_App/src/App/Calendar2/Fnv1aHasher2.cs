namespace App.Calendar2
{
    /// <summary>
    /// Класс, содержащий ряд функций-утилит.
    /// </summary>
    internal sealed class Fnv1aHasher2
    {
        /// <summary>
        /// FNV-1a over UTF-16 code units. Null gives 0 and an empty string gives 2166136261. The
        /// uint multiplication wraps modulo 2^32.
        /// </summary>
        internal static uint ComputeHash(string aa)
        {
            uint ab = default(uint);
            if (aa != null)
            {
                ab = 2166136261;
                for (int ac = 0; ac < aa.Length; ac++)
                {
                    // Each character is XORed into the hash before the multiplication, which is
                    // the FNV-1a order. Reversing the two steps changes every hash.
                    ab = (aa[ac] ^ ab) * 16777619;
                }
            }
            return ab;
        }
    }
}
