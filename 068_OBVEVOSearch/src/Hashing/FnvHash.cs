/*
 * Computes a 32-bit FNV-1a hash over a string's UTF-16 code units.
 */
using System;

namespace Hashing
{
    internal sealed class FnvHash
    {
        internal static uint Compute(String value)
        {
            uint hash = 0U;
            // Null hashes to 0, while an empty string returns the starting constant 2166136261.
            if (value != null)
            {
                hash = 2166136261U;
                for (int i = 0; i < value.Length; i++) hash = ((uint)value[i] ^ hash) * 16777619U;
            }
            return hash;
        }
    }
}
