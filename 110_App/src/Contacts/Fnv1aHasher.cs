/*
 * Computes the 32-bit FNV-1a hash of a string's UTF-16 chars with wrapping arithmetic; a null
 * string hashes to 0.
 */
namespace Contacts {
    internal sealed class Fnv1aHasher {
        internal static uint ComputeHash(string text) {
            unchecked {
                uint hash = default;
                if (text != null) {
                    hash = ((uint)2166136261);
                    for (int i = 0; i < text.Length; i++) {
                        // XOR before multiply is the 1a order.
                        hash = (((uint)text[i]) ^ hash) * ((uint)16777619);
                    }
                }
                return hash;
            }
        }
    }
}
