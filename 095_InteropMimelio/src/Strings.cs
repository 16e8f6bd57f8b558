/// <summary>
/// Computes a 32-bit FNV-1a hash over a string's UTF-16 code units, returning 0 for null.
/// </summary>
internal sealed class Strings
{
    internal static uint GetFNVStableHash(string key)
    {
        uint num = 0;
        if (key != null)
        {
            // FNV-1a
            num = 2166136261u;
            for (int i = 0; i < key.Length; i++)
            {
                // The multiplication wraps modulo 2^32 in the default unchecked context.
                num = (key[i] ^ num) * 16777619u;
            }
        }
        return num;
    }
}
